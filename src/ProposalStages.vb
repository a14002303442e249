' Stores and reads proposal stage records in the BP_ProposalStages table by building SQL text from
' the object's fields and running it through the shared data access helpers. A caller fills the
' properties and then calls CreateStages to insert a row, which also sets StageId, or
' UpdateConditions to rewrite the row that StageId names. GetLstOfStages and GetProposaslByStatus
' do not use the instance fields for filtering and return rows as a DataTable. Numeric values are
' put into the SQL directly, while dates and strings go through GetQuote.
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Public Class ProposalStages

    ''' <summary>
    ''' Set from the "DataSource" connection in the constructor; GetLstOfStages uses it to qualify
    ''' the Person table in the join.
    ''' </summary>
    Private msDataBaseName As String
    Private msTCDataBaseName As String
    Private mlStageId As Long
    Private mlProposalId As Long
    Private miStageType As StageTypeEnum
    ''' <summary>
    ''' New stages default to today's date; ModifiedOn starts at 1/1/1900 and is written as-is
    ''' unless the caller sets it.
    ''' </summary>
    Private mdtCreatedOn As Date = Today
    Private mdtModifiedOn As Date = #1/1/1900#
    Private mlCreatedbyPostID As Long
    Private msRemarks As String = Nothing
    Private miMessageId As Integer
    Private msUserRemarks As String = Nothing
    Private menIsPostedtoExtApp As PostedtoExtAppStatus
    Private msDataXferToApp As String = Nothing


    ''' <summary>
    ''' Resolves both database names once per instance and starts the posting status at NA (0)
    ''' rather than Pending.
    ''' </summary>
    Public Sub New()
        msDataBaseName = RALNETEC.DataAccess.clsFunctions.GetDatabaseName("DataSource")
        msTCDataBaseName = RALNETEC.DataAccess.clsFunctions.GetDatabaseName("TCDataSource")
        IsPostedtoExtApp = PostedtoExtAppStatus.NA
    End Sub
    ''' <summary>
    ''' Implicit numbering continues from 1, so RejectionLetter is 2 and SiteVisit is 10.
    ''' </summary>
    Public Enum VELLETIXProposalStages
        ProposalCreated = 1
        RejectionLetter
        DrawingResubmitted
        TechnicalScrutinyDone
        TechnicalRejection
        CCGenerated
        DocumentVerificationRejection
        DocumentVerificationcomplied
        DocumentComplied
        SiteVisit
    End Enum

    ''' <summary>
    ''' Starts at None = 0, so NotifyForFee is 8.
    ''' </summary>
    Public Enum SYNEVELProposalStages
        None = 0
        DocumentRejection
        ProposalRejection
        TechnicalRejection
        DrawingVerified
        DocumentVerified
        SiteVisitDone
        Approved
        NotifyForFee
    End Enum

    ''' <summary>
    ''' Numbered 1 to 12, ending with DocumentRejection = 12.
    ''' </summary>
    Public Enum PELNETIXProposalStages
        ProposalCreated = 1
        RefusalShowCause
        Objection
        FinalRejection
        RejectionLetter
        DrawingResubmitted
        TechnicalScrutinyDone
        TechnicalRejection
        AgendaGenarated
        CCGenerated
        Compliance
        DocumentRejection
    End Enum



    ''' <summary>
    ''' Numbered from 0, so ProposalReSubmit is 12.
    ''' </summary>
    Public Enum PELDAVIKProposalStage
        ProposalCreated = 0
        GreenFileNotReceived
        GreenFileReceived
        DemandNoteCreated
        NotifyToSurvey
        TechnicalScrutinyDone
        ScrutinyDone
        GreenFileVerified
        SentForApproval
        Approved
        DrawingRejected
        ProposalRejected
        ProposalReSubmit
    End Enum
    ''' <summary>
    ''' Numbering starts at 12, so DocumentNotAttached is 13 and AcknowledgementLetterIssued is 23.
    ''' </summary>
    Public Enum ZALROMEXRejectionStage
        FileNotReceived = 12
        DocumentNotAttached
        FireDocumentNotAttached
        DocumentNotVerified
        FireDocumentNotVerified
        PreDCRRejection
        AutoDCRRejection
        FirePreDCRRejection
        FireAutoDCRRejection
        ManualObjection
        FireManualObjection
        AcknowledgementLetterIssued
    End Enum
    ''' <summary>
    ''' The numeric value is what goes into the StageType column; CompletionCertificate is 7.
    ''' </summary>
    Public Enum StageTypeEnum
        Misc = 0
        CCCreated = 1
        IODLetterSent
        AppliedPlithCertificate
        DemandNote
        SubmitNewProposal
        ApplyForOccupancy
        CompletionCertificate
    End Enum

    ''' <summary>
    ''' Stored as NA = 0, Pending = 1, Posting_Completed = 2 through GetHashCode in the SQL
    ''' builders.
    ''' </summary>
    Public Enum PostedtoExtAppStatus
        NA
        Pending
        Posting_Completed
    End Enum
#Region "Properties"

    Public Property StageId() As Long
        Get
            Return mlStageId
        End Get
        Set(ByVal Value As Long)
            mlStageId = Value
        End Set
    End Property

    Public Property ProposalId() As Long
        Get
            Return mlProposalId
        End Get
        Set(ByVal Value As Long)
            mlProposalId = Value
        End Set
    End Property

    Public Property StageType() As StageTypeEnum
        Get
            Return miStageType
        End Get
        Set(ByVal Value As StageTypeEnum)
            miStageType = Value
        End Set
    End Property

    Public Property CreatedOnDate() As Date
        Get
            Return mdtCreatedOn
        End Get
        Set(ByVal Value As Date)
            mdtCreatedOn = Value
        End Set
    End Property

    Public Property ModifiedOnDate() As Date
        Get
            Return mdtModifiedOn
        End Get
        Set(ByVal Value As Date)
            mdtModifiedOn = Value
        End Set
    End Property

    Public Property CreatedbyPostID() As Long
        Get
            Return mlCreatedbyPostID
        End Get
        Set(ByVal Value As Long)
            mlCreatedbyPostID = Value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Return msRemarks
        End Get
        Set(ByVal Value As String)
            msRemarks = Value
        End Set
    End Property

    Public Property MessageId() As Integer
        Get
            Return miMessageId
        End Get
        Set(ByVal Value As Integer)
            miMessageId = Value
        End Set
    End Property

    Public Property UserRemarks() As String
        Get
            Return msUserRemarks
        End Get
        Set(ByVal Value As String)
            msUserRemarks = Value
        End Set
    End Property

    Public Property IsPostedtoExtApp() As PostedtoExtAppStatus
        Get
            Return menIsPostedtoExtApp
        End Get
        Set(ByVal Value As PostedtoExtAppStatus)
            menIsPostedtoExtApp = Value
        End Set
    End Property

    Public Property DataXferToApp() As String
        Get
            Return msDataXferToApp
        End Get
        Set(ByVal value As String)
            msDataXferToApp = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' No return type is declared, so the result is an Object holding the new StageId on success or
    ''' 0 after any exception.
    ''' </summary>
    Public Function CreateStages()
        Dim lbCommited As Boolean
        Dim lsSql As String

        Try

            ' The transaction is opened and closed on "DataSource", while the insert itself is
            ' sent to "TCDataSource".
            lbCommited = RALNETEC.DataAccess.clsDataAccessFunctions.BeginTrans("DataSource")

            ' StageId is not in the column list; the key comes back from AddData instead.
            lsSql = "INSERT INTO BP_ProposalStages ( ProposalId" & _
                    ",StageType" & _
                    ",CreatedOn" & _
                    ",ModifiedOn" & _
                    ",CreatedbyPostID" & _
                    ",Remarks" & _
                    ",MessageId" & _
                    ",UserRemarks" & _
                    ",IsPostedtoExtApp" & _
                    ",DataXferToApp" & _
                    ")" & vbCrLf & _
                    "VALUES(" & mlProposalId & _
                      "," & vbCrLf & miStageType & _
                      "," & RALNETEC.DataAccess.clsFunctions.GetQuote(mdtCreatedOn) & _
                      "," & vbCrLf & RALNETEC.DataAccess.clsFunctions.GetQuote(mdtModifiedOn) & _
                      "," & mlCreatedbyPostID & _
                      "," & RALNETEC.DataAccess.clsFunctions.GetQuote(msRemarks) & _
                      "," & vbCrLf & miMessageId & _
                      "," & RALNETEC.DataAccess.clsFunctions.GetQuote(msUserRemarks) & _
                      "," & IsPostedtoExtApp.GetHashCode & _
                      "," & RALNETEC.DataAccess.clsFunctions.GetQuote(DataXferToApp) & _
                      ")" & vbCrLf

            ' Storing the returned key lets a later UpdateConditions call on this same instance
            ' target the row just inserted.
            mlStageId = RALNETEC.DataAccess.clsDataAccessFunctions.AddData(lsSql, "BP_ProposalStages", "TCDataSource")

            lbCommited = True

            RALNETEC.DataAccess.clsDataAccessFunctions.CommitTrans(lbCommited, "DataSource")

            Return mlStageId
        Catch ex As Exception
            lbCommited = True
            RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(lbCommited, "DataSource")
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalStages", "CreateStages", ex.Message)
            Return 0
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Overwrites every editable column of the row whose StageId matches mlStageId; ProposalId and
    ''' CreatedOn are left unchanged. With StageId still 0, it targets StageId 0. It has no declared
    ''' return type and returns Nothing on every path.
    ''' </summary>
    Public Function UpdateConditions()
        Dim lbCommited As Boolean
        Dim lsSql As String

        Try

            lbCommited = RALNETEC.DataAccess.clsDataAccessFunctions.BeginTrans("DataSource")

            lsSql = "UPDATE BP_ProposalStages SET "
            lsSql = lsSql & _
                    " StageType = " & miStageType & _
                    "," & vbCrLf & " ModifiedOn = " & RALNETEC.DataAccess.clsFunctions.GetQuote(mdtModifiedOn) & _
                    "," & vbCrLf & " CreatedbyPostID = " & RALNETEC.DataAccess.clsFunctions.GetQuote(CStr(mlCreatedbyPostID)) & _
                    "," & vbCrLf & " Remarks = " & RALNETEC.DataAccess.clsFunctions.GetQuote(msRemarks) & _
                    "," & vbCrLf & " MessageId = " & miMessageId & _
                    "," & vbCrLf & " IsPostedtoExtApp = " & IsPostedtoExtApp.GetHashCode & _
                    "," & vbCrLf & " DataXferToApp = " & RALNETEC.DataAccess.clsFunctions.GetQuote(DataXferToApp) & _
                    "," & vbCrLf & " UserRemarks = " & RALNETEC.DataAccess.clsFunctions.GetQuote(msUserRemarks)
            lsSql = lsSql & " WHERE StageId = " & mlStageId

            Call RALNETEC.DataAccess.clsDataAccessFunctions.UpdateData(lsSql, "TCDataSource")

            lbCommited = True
            RALNETEC.DataAccess.clsDataAccessFunctions.CommitTrans(lbCommited, "DataSource")

        Catch ex As Exception
            lbCommited = True
            RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(lbCommited, "DataSource")
            ' The error log records this method under the name "UpdateStages".
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalStages", "UpdateStages", ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns the stages of one proposal, joined to Person for the creator's name, with optional
    ''' filters and ordering. A message ID or stage type of 0 or less means that filter is not
    ''' applied. On error it logs and returns Nothing.
    ''' </summary>
    Function GetLstOfStages(ByVal piProposalId As Long, Optional ByVal piMessageId As Long = 0, Optional ByVal psSortOnColumn As String = "PS.CreatedOn", Optional ByVal SortBy As SortOrder = 1, Optional ByVal piStageType As Long = 0, Optional ByVal psCreatedBy As String = "") As DataTable
        Dim lsSql As String
        Dim ldaExecute As DataTable

        Try
            lsSql = "SELECT StageID, ProposalId, StageType, PS.CreatedOn, PS.ModifiedOn, Remarks, isNull(CreatedByPostID,0) as CreatedBy, isNull(MessageId,0) as MessageId, UserRemarks,PS.IsPostedtoExtApp,PS.DataXferToApp," & vbCrLf & _
                    "Isnull(Replace(P.Name,'$',''),'') as Name FROM BP_ProposalStages PS Left Outer Join " & msDataBaseName & "." & RALNETEC.DataAccess.clsDataAccessFunctions.DBUser & "Person P On P.PostId=PS.CreatedByPostID where ProposalId = " & piProposalId

            If piMessageId > 0 Then
                lsSql = lsSql & " And  MessageId = " & piMessageId
            End If

            If piStageType > 0 Then
                lsSql = lsSql & " And  StageType = " & piStageType
            End If

            ' Keeps only the comma-separated entries that parse as Long; for example "12, x,7"
            ' becomes "In (12,7)".
            If Trim(psCreatedBy) <> "" Then
                Dim lsPostIds As String = ""
                Dim llPostId As Long
                For Each lsPostId As String In Split(psCreatedBy, ",")
                    If Long.TryParse(Trim(lsPostId), llPostId) Then
                        If lsPostIds <> "" Then lsPostIds = lsPostIds & ","
                        lsPostIds = lsPostIds & llPostId
                    End If
                Next
                ' If no entry parses, the filter becomes "In (0)" so the call still filters by
                ' creator instead of dropping the condition.
                If lsPostIds = "" Then lsPostIds = "0"
                lsSql = lsSql & " And  CreatedByPostID In (" & lsPostIds & ")"
            End If

            ' The sort column is spliced into the SQL as text, so only letters, digits,
            ' underscore, dot, comma, brackets and spaces are accepted; anything else, or Nothing,
            ' falls back to PS.CreatedOn.
            If psSortOnColumn Is Nothing OrElse Not Regex.IsMatch(psSortOnColumn, "^[A-Za-z0-9_.,\[\] ]+$") Then
                psSortOnColumn = "PS.CreatedOn"
            End If

            ' The default SortBy of 1 is SortOrder.Ascending; SortOrder.None adds no ORDER BY, so
            ' row order is left to the database.
            If SortBy = SortOrder.Ascending Then
                lsSql = lsSql & " order by " & psSortOnColumn & " ASC"
            ElseIf SortBy = SortOrder.Descending Then
                lsSql = lsSql & " order by " & psSortOnColumn & " DESC"
            End If

            ' Only the first table of the returned DataSet is used.
            ldaExecute = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lsSql, , , "TCDataSource").Tables(0)
            Return ldaExecute
        Catch ex As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalStages", "GetLstOfStages", ex.Message)
        Finally
            ' Clearing the local here does not affect the value already returned, because Return
            ' has evaluated the reference before Finally runs.
            ldaExecute = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Selects every column of every stage with the given posting status across all proposals; for
    ''' example Pending filters on IsPostedtoExtApp = 1. On error it logs and returns Nothing.
    ''' </summary>
    Function GetProposaslByStatus(ByVal penPostedtoExtAppStatus As ProposalStages.PostedtoExtAppStatus) As DataTable
        Dim lsSql As String
        Dim ldaExecute As DataTable

        Try
            lsSql = "SELECT * FROM BP_ProposalStages "

            lsSql = lsSql & " WHERE  IsPostedtoExtApp = " & penPostedtoExtAppStatus.GetHashCode

            ldaExecute = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lsSql, , , "TCDataSource").Tables(0)
            Return ldaExecute
        Catch ex As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalStages", "GetProposaslByStatus", ex.Message)
        Finally
            ldaExecute = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Numbered from 0, so DrawingNotInFormat is 12.
    ''' </summary>
    Public Enum BRAREVEXProposalStages
        ProposalCreated = 0
        HardCopiesPending
        HardCopiesReceived
        SiteVisitCompleted
        TechnicalScrutinyDone
        Approved
        ProposalReturned
        ProposalResubmitted
        ProposalRejected
        DrawingRejected
        ScrutinyDone
        SiteVisitRejection
        DrawingNotInFormat
    End Enum
End Class
