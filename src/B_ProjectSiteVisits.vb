' Holds one site-visit record for a proposal and reads and writes it in the B_ProjectSiteVisits
' table by building SQL text for the shared data-access helpers. Save inserts a new row, first
' marking earlier rows for the same proposal and action as Cancelled. Update rewrites every column
' of the row named by ID. The GetDetails loaders copy the first matching row into the fields
' through Ini_SiteVisitDetails, or set ProposalID to 0 when nothing matches, so callers test
' ProposalID after loading. The list methods return query results directly, with ID lists passed
' through ToIdList and sort text through CheckedSortBy.
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports System.Collections.Generic
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Public Class B_ProjectSiteVisits

    Private miIdValue As Integer
    Private miProposalIdValue As Integer
    Private miActionId As Integer
    Private mdtDueDate As DateTime
    Private mdtVisitedOn As DateTime
    ''' <summary>
    ''' Kept as the enum but written to the database as its number, so the stored values 1 to 6 must
    ''' stay in step with enStatus.
    ''' </summary>
    Private menStatus As enStatus
    Private miVisitedBy As Integer
    ''' <summary>
    ''' Filled only when a row is loaded. Save looks the name up again from Person and Update takes
    ''' it from a SQL variable, so this field is never written back.
    ''' </summary>
    Private msSIName As String
    Private msRemarks As String
    Private miSiteVisitNumber As Integer
    Private miVisitType As Integer
    Private miVisitedByPostId As Integer
    Private miFlowId As Integer
    Private mdtPublishDate As Date
    Private menCategory As enCategory
    ''' <summary>
    ''' Starts at 1, the same value beforeSave sets, so a new object stores 1 unless a caller
    ''' changes it.
    ''' </summary>
    Private miIsArchived As Short = 1

    Public Property ID() As Integer
        Get
            Return miIdValue
        End Get
        Set(ByVal Value As Integer)
            miIdValue = Value
        End Set
    End Property

    Public Property ProposalID() As Integer
        Get
            Return miProposalIdValue
        End Get
        Set(ByVal Value As Integer)
            miProposalIdValue = Value
        End Set
    End Property

    Public Property ActionId() As Integer
        Get
            Return miActionId
        End Get
        Set(ByVal Value As Integer)
            miActionId = Value
        End Set
    End Property

    Public Property DueDate() As DateTime
        Get
            Return mdtDueDate
        End Get
        Set(ByVal Value As DateTime)
            mdtDueDate = Value
        End Set
    End Property

    Public Property VisitedOn() As DateTime
        Get
            Return mdtVisitedOn
        End Get
        Set(ByVal Value As DateTime)
            mdtVisitedOn = Value
        End Set
    End Property

    Public Property Status() As enStatus
        Get
            Return menStatus
        End Get
        Set(ByVal Value As enStatus)
            menStatus = Value
        End Set
    End Property

    Public Property VisitedBy() As Integer
        Get
            Return miVisitedBy
        End Get
        Set(ByVal Value As Integer)
            miVisitedBy = Value
        End Set
    End Property

    Public ReadOnly Property SIName() As String
        Get
            Return msSIName
        End Get
    End Property
    Public Property Remarks() As String
        Get
            Return msRemarks
        End Get
        Set(ByVal Value As String)
            msRemarks = Value
        End Set
    End Property
    Public Property SiteVisitNumber() As Integer
        Get
            Return miSiteVisitNumber
        End Get
        Set(ByVal Value As Integer)
            miSiteVisitNumber = Value
        End Set
    End Property
    Public Property VisitType() As Integer
        Get
            Return miVisitType
        End Get
        Set(ByVal Value As Integer)
            miVisitType = Value
        End Set
    End Property
    Public Property VisitedByPostId() As Integer
        Get
            Return miVisitedByPostId
        End Get
        Set(ByVal Value As Integer)
            miVisitedByPostId = Value
        End Set
    End Property
    Public Property FlowID() As Integer
        Get
            Return miFlowId
        End Get
        Set(ByVal Value As Integer)
            miFlowId = Value
        End Set
    End Property
    Public Property PublishDate() As Date
        Get
            Return mdtPublishDate
        End Get
        Set(ByVal Value As Date)
            mdtPublishDate = Value
        End Set
    End Property
    Public Property Category() As enCategory
        Get
            Return menCategory
        End Get
        Set(ByVal Value As enCategory)
            menCategory = Value
        End Set
    End Property
    Public Property IsArchived() As Short
        Get
            Return miIsArchived
        End Get
        Set(ByVal Value As Short)
            miIsArchived = Value
        End Set
    End Property
    ''' <summary>
    ''' Save and Update write whatever IsArchived holds, so calling this first makes the written row
    ''' carry 1 even if a loaded row had another value.
    ''' </summary>
    Public Sub beforeSave()
        Me.IsArchived = 1
    End Sub
    ''' <summary>
    ''' Turns a comma-separated text into a list of whole numbers before it goes into an IN clause.
    ''' Each item is trimmed, parsed as a Long with an optional sign and written back in invariant
    ''' form. For example " 3, +5,-2" becomes "3,5,-2". An empty input, an empty item from a
    ''' trailing comma, or any non-numeric item throws a FormatException. A value beyond the Long
    ''' range throws an OverflowException. The calling method's Catch logs either exception.
    ''' </summary>
    Private Shared Function ToIdList(ByVal psList As String) As String
        Dim lsIds As New List(Of String)
        For Each lsItem As String In psList.Split(","c)
            lsIds.Add(Long.Parse(lsItem.Trim(), NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", lsIds)
    End Function
    ''' <summary>
    ''' Accepts each comma-separated sort term only if it is a plain or bracketed name. The name may
    ''' be dotted and may end in ASC or DESC. For example "SV.DueDate DESC" and " VisitedOn " pass.
    ''' "DueDate;x" throws an ArgumentException. The text is returned unchanged, including its
    ''' spaces, once every term passes.
    ''' </summary>
    Private Shared Function CheckedSortBy(ByVal psSortBy As String) As String
        For Each lsTerm As String In psSortBy.Split(","c)
            If Not Regex.IsMatch(lsTerm.Trim(), "^(\[[^\[\]]+\]|[A-Za-z_]\w*)(\.(\[[^\[\]]+\]|[A-Za-z_]\w*))*(\s+(ASC|DESC))?\z", RegexOptions.IgnoreCase) Then
                Throw New ArgumentException("Invalid sort expression.", "psSortBy")
            End If
        Next
        Return psSortBy
    End Function
    ' Save
    Public Function Save(Optional ByVal isStatusUpdateRequired As Boolean = True) As Object
        ' Returns the new row's ID, or -1 after logging and rolling back when any step throws. The
        ' flag from BeginTrans is passed unchanged to CommitTrans or RollBackTrans.
        Dim lbActiveTrans As Boolean
        Dim lsb As System.Text.StringBuilder = New System.Text.StringBuilder()
        Dim lsSQL As String
        Dim liCnt As Integer
        Dim vsVisitedByName As String
        Try
            lbActiveTrans = BeginTrans()

            ' When the caller passes False, older rows keep their status. Several rows for one
            ' proposal and action can then stay in NewSiteVisit, and the loader by proposal and
            ' action takes whichever comes first.
            If isStatusUpdateRequired = True Then
                lsSQL = "Select * from B_ProjectSiteVisits Where ProposalId=" & miProposalIdValue & " And ActionId=" & miActionId
                ' The value GetValue returns for this query is converted to Integer, and only a
                ' positive result leads to the cancel step below.
                liCnt = clsDataAccessFunctions.GetValue(lsSQL.ToString)

                If liCnt > 0 Then
                    ' Rows for the same proposal and action are marked Cancelled before the new
                    ' row goes in, so this path leaves one live row per proposal and action. This
                    ' runs inside the same transaction as the insert, so a failed insert also
                    ' rolls back the cancellation.
                    lsSQL = "Update B_ProjectSiteVisits Set Status=" & enStatus.Cancelled & " Where ProposalId=" & miProposalIdValue & " And ActionId=" & miActionId
                    clsDataAccessFunctions.UpdateData(lsSQL.ToString)
                End If
            End If

            ' The visitor's name is read from Person at insert time rather than taken from
            ' msSIName, so the SIName column holds the name current when the row is saved.
            vsVisitedByName = clsDataAccessFunctions.GetValue("SELECT Name FROM Person WHERE PersonID=" & VisitedBy)


            ' The column list and the values list must stay in the same order. Status is
            ' concatenated as its enum number. Category goes in through GetHashCode, which for
            ' this Integer-based enum gives its numeric value, so Periodic is stored as 7.
            lsb.Append(" Insert Into B_ProjectSiteVisits ") _
                                .Append(" ( ProposalID,ActionId,DueDate,VisitedOn,Status,VisitedBy, Remarks,SiteVisitNumber,SIName,VisitedByPostId,FlowID,PublishDate,VisitType,Category,IsArchived) ") _
                                .Append(" Values (" & miProposalIdValue & "," & miActionId & "," & GetQuote(mdtDueDate) & "," & GetQuote(mdtVisitedOn) & ",") _
                                .Append(menStatus & "," & miVisitedBy & "," & GetQuote(msRemarks) & "," & miSiteVisitNumber & "," & GetQuote(vsVisitedByName) & "," & miVisitedByPostId & "," & miFlowId & "," _
                                 & GetQuote(PublishDate) & "," & miVisitType & "," & Me.Category.GetHashCode & "," & Me.IsArchived & ")")

            ' Storing the new ID makes this object refer to the inserted row, so a later Update on
            ' the same object targets it.
            miIdValue = AddData(lsb.ToString(), "B_ProjectSiteVisits")
            CommitTrans(lbActiveTrans)
            Return miIdValue

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectSiteVisits", "Save", ex.Message)
            RollBackTrans(lbActiveTrans)
            Return -1
        Finally
            lsb = Nothing

        End Try
    End Function

    ' Get details of ProjectSiteVisits By Id
    Public Function GetDetailsById(ByVal miProposalId As Integer, ByVal plActionID As Long) As Object
        ' Loads only a row still in NewSiteVisit for the given proposal and action. With no Order
        ' By, the first row the database returns wins when several match. The function returns
        ' Nothing, and the result is read from the properties.
        Dim dsData As DataSet
        Dim sbSQL As New System.Text.StringBuilder

        Try
            sbSQL.Append(" Select ID,ProposalID,ActionId,DueDate,VisitedOn,Status, VisitedBy,SIName, Remarks, SiteVisitNumber,VisitedByPostId,FlowID,PublishDate,VisitType,Category,IsArchived From B_ProjectSiteVisits") _
                    .Append(" Where ProposalID = " & miProposalId)
            sbSQL.Append(" And ActionId=" & plActionID)
            sbSQL.Append(" And Status=" & enStatus.NewSiteVisit)

            dsData = GetData(sbSQL.ToString, "", Nothing, "TCDataSource", Nothing)

            If dsData.Tables(0).Rows.Count <> 0 Then
                Ini_SiteVisitDetails(dsData.Tables(0).Rows(0))
            Else
                ' ProposalID 0 is the not-found signal. The other fields keep whatever values they
                ' held before the call.
                miProposalIdValue = 0
            End If

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectSiteVisits", "GetDetailsById", ex.Message)
        Finally
            ' The DataSet is disposed only after its row has been copied into the fields, so
            ' nothing here refers to it afterwards.
            If dsData IsNot Nothing Then dsData.Dispose()
            dsData = Nothing
            sbSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Looks up by primary key with no status filter, so a Cancelled or Verified row loads just as
    ''' a new one does.
    ''' </summary>
    Public Function GetDetailsById(ByVal miId As Integer) As Object
        Dim dsData As DataSet
        Dim sbSQL As New System.Text.StringBuilder

        Try

            sbSQL.Append(" Select ID,ProposalID,ActionId,DueDate,VisitedOn,Status, VisitedBy,SIName, Remarks, SiteVisitNumber,VisitedByPostId,FlowID,PublishDate,VisitType,Category,IsArchived From B_ProjectSiteVisits")
            sbSQL.Append(" Where ID=" & miId)

            dsData = GetData(sbSQL.ToString, "", Nothing, "TCDataSource", Nothing)

            If dsData.Tables(0).Rows.Count <> 0 Then
                Ini_SiteVisitDetails(dsData.Tables(0).Rows(0))
            Else
                miProposalIdValue = 0
            End If

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectSiteVisits", "GetDetailsById", ex.Message)
        Finally
            If dsData IsNot Nothing Then dsData.Dispose()
            dsData = Nothing
            sbSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Finds the given person's row in the newest visit round of a proposal. If the proposal's
    ''' highest SiteVisitNumber is 2, only round-2 rows are searched. With no rows at all,
    ''' GetMaxSiteVisitNo gives 1, the query finds nothing, and ProposalID is set to 0. enStatus.All
    ''' leaves out the status filter.
    ''' </summary>
    Public Function GetDetailsBySiteVisitNo(ByVal miProposalId As Integer, ByVal piPersonID As Integer, Optional ByVal State As enStatus = enStatus.All) As Object
        Dim dsData As DataSet
        Dim sbSQL As New System.Text.StringBuilder
        Dim vimaxSiteVisitNo As Integer
        Try
            vimaxSiteVisitNo = GetMaxSiteVisitNo(miProposalId)
            sbSQL.Append(" Select ID,ProposalID,ActionId,DueDate,VisitedOn,Status, VisitedBy,SIName, Remarks, SiteVisitNumber,VisitedByPostId,FlowID,PublishDate,VisitType,Category,IsArchived From B_ProjectSiteVisits") _
                       .Append(" Where ProposalID = " & miProposalId)
            sbSQL.Append(" And SiteVisitNumber=" & vimaxSiteVisitNo)
            sbSQL.Append(" And VisitedBy=" & piPersonID)
            If State <> enStatus.All Then
                sbSQL.Append(" And Status=" & State.GetHashCode)
            End If

            dsData = GetData(sbSQL.ToString, "", Nothing, "TCDataSource", Nothing)

            If dsData.Tables(0).Rows.Count <> 0 Then
                Ini_SiteVisitDetails(dsData.Tables(0).Rows(0))
            Else
                miProposalIdValue = 0
            End If

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectSiteVisits", "GetDetailsBySiteVisitNo", ex.Message)
        Finally
            If dsData IsNot Nothing Then dsData.Dispose()
            dsData = Nothing
            sbSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' ISNULL turns "no rows" into 0, and 0 is then changed to 1. A proposal with no visits and one
    ''' with only round 1 therefore both give 1. A failed query also yields 1 after logging.
    ''' </summary>
    Public Shared Function GetMaxSiteVisitNo(ByVal miProposalId As Integer) As Integer
        Dim sbSql As New System.Text.StringBuilder()
        Dim liMaxSiteVisitNo As Integer
        Try
            sbSql.Append("Select Isnull(MAX(SiteVisitNumber),0) from B_ProjectSiteVisits Where ProposalId=" & miProposalId)
            liMaxSiteVisitNo = clsDataAccessFunctions.GetValue(sbSql.ToString, "TCDataSource", Nothing)
            If liMaxSiteVisitNo = 0 Then
                liMaxSiteVisitNo = 1
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "B_ProjectSiteVisits", "GetMaxSiteVisitNo", ex.Message)
            liMaxSiteVisitNo = 1
        Finally
            sbSql = Nothing
        End Try
        Return liMaxSiteVisitNo

    End Function
    ''' <summary>
    ''' Each optional argument left at its default skips its filter. The defaults are All for
    ''' status, -1 for action, visit number and visit ID, and an empty visitor list.
    ''' pbIsForMAXSiteVisitNo takes precedence over piSiteVisitNo. On any exception the error is
    ''' logged and the function returns Nothing.
    ''' </summary>
    Public Function GetDetailsByProposalId(ByVal miProposalId As Integer, _
                Optional ByVal menStatus As enStatus = enStatus.All, _
                Optional ByVal plActionID As Long = -1, _
                Optional ByVal msVisitedBy As String = "", _
                Optional ByVal psSortBy As String = " VisitedOn ", _
                Optional ByVal pbSortAscending As Boolean = False, _
                Optional ByVal pbIsForMAXSiteVisitNo As Boolean = False, _
                Optional ByVal piSiteVisitNo As Integer = -1, _
                Optional ByVal piSiteVisitID As Integer = -1) _
                As DataSet
        Dim dsData As DataSet
        Dim sbSQL As New System.Text.StringBuilder

        Dim vimaxSiteVisitNo As Integer
        Try
            ' The highest visit number is fetched before the SQL is built, and only when the
            ' newest-round filter is requested.
            If pbIsForMAXSiteVisitNo Then
                vimaxSiteVisitNo = GetMaxSiteVisitNo(miProposalId)
            End If
            sbSQL.Append(" Select ID,ProposalID,ActionId,DueDate,VisitedOn,Status, VisitedBy, SIName,Remarks,SiteVisitNumber,VisitedByPostId,FlowID,PublishDate,VisitType,Category,IsArchived From B_ProjectSiteVisits ") _
                       .Append(" Where ProposalID = " & miProposalId)

            If menStatus <> enStatus.All Then
                sbSQL.Append(" And Status=" & menStatus)
            End If

            ' This test uses > -1, so an ID of 0 still adds a filter. The action and visit-number
            ' tests use <> -1, so there any value other than -1, even -2, filters.
            If piSiteVisitID > -1 Then
                sbSQL.Append(" And Id=" & piSiteVisitID)
            End If

            If plActionID <> -1 Then
                sbSQL.Append(" And ActionId=" & plActionID)
            End If
            If Trim(msVisitedBy) <> "" Then
                ' A visitor list such as "12, 15" becomes "VisitedBy IN (12,15)" through ToIdList.
                sbSQL.Append(" And VisitedBy IN (" & ToIdList(msVisitedBy) & ")")
            End If

            If pbIsForMAXSiteVisitNo Then
                sbSQL.Append(" And SiteVisitNumber=" & vimaxSiteVisitNo)
            ElseIf piSiteVisitNo <> -1 Then
                sbSQL.Append(" And SiteVisitNumber=" & piSiteVisitNo)
            End If

            ' The direction is appended after the whole sort text, so it applies to the last term
            ' only. With the defaults the clause reads "Order By  VisitedOn  DESC".
            If psSortBy <> "" Then
                sbSQL.Append(" Order By " & CheckedSortBy(psSortBy))
                If pbSortAscending <> True Then
                    sbSQL.Append(" DESC ")
                Else
                    sbSQL.Append(" ASC ")
                End If
            End If

            dsData = GetData(sbSQL.ToString, "", Nothing, "TCDataSource", Nothing)
            Return dsData

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectSiteVisits", "GetDetailsByProposalId", ex.Message)
        Finally
            If dsData IsNot Nothing Then dsData.Dispose()
            dsData = Nothing
            sbSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns every visit of the proposal, in any status, ordered by round. The inner joins drop
    ''' visits whose person or designation row is missing. Name is SIName with each '$' replaced by
    ''' a space. On an exception the error is logged and Nothing is returned.
    ''' </summary>
    Public Function GetSiteInspectionList(ByVal piProposalID As Long) As DataTable
        Dim vsSQL As String
        Dim vdtSiteVisitList As DataTable
        Try
            vsSQL = " Select ID,ProposalID,DueDate,VisitedOn,PSV.Status, VisitedBy,SIName, Remarks,SiteVisitNumber,VisitedByPostId,FlowID,PublishDate,VisitType,PSV.Category,PSV.IsArchived, " _
                       & " Replace(SIName, '$', ' ') as Name, Deg.DesignationName " _
                       & " From B_ProjectSiteVisits PSV " _
                       & " Inner Join Person P on P.PersonId= PSV.VisitedBy " _
                       & " Inner Join Designation Deg on Deg.DesignationID= P.DesignID " _
                       & " where ProposalID =" & piProposalID
            vsSQL = vsSQL + " Order by PSV.SiteVisitNumber "

            vdtSiteVisitList = GetData(vsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return vdtSiteVisitList

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_SiteVisitDetails", "GetSiteInspectionList", ex.Message)
        Finally
            vsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies one result row into the fields. Each value converts from Object to the property type
    ''' at run time, so numeric Status and Category become their enum members. A DBNull in any
    ''' column makes the conversion throw, and the calling loader's Catch logs it, leaving the
    ''' fields partly filled. msSIName is set directly because SIName has no setter.
    ''' </summary>
    Friend Sub Ini_SiteVisitDetails(ByVal pyDataRow As DataRow)

        ID = pyDataRow.Item("ID")
        ProposalID = pyDataRow.Item("ProposalID")
        ActionId = pyDataRow.Item("ActionId")
        DueDate = pyDataRow.Item("DueDate")
        VisitedOn = pyDataRow.Item("VisitedOn")
        Status = pyDataRow.Item("Status")
        VisitedBy = pyDataRow.Item("VisitedBy")
        msSIName = pyDataRow.Item("SIName")
        Remarks = pyDataRow.Item("Remarks")
        SiteVisitNumber = pyDataRow.Item("SiteVisitNumber")
        VisitedByPostId = pyDataRow.Item("VisitedByPostId")
        FlowID = pyDataRow.Item("FlowID")
        PublishDate = pyDataRow.Item("PublishDate")
        VisitType = pyDataRow.Item("VisitType")
        Category = pyDataRow.Item("Category")
        IsArchived = pyDataRow.Item("IsArchived")
    End Sub

    Public Function Update() As Object
        Dim lsb As System.Text.StringBuilder = New System.Text.StringBuilder()
        Try
            lsb.Append("DECLARE @SIName as Varchar(200); ") _
                    .Append(" SELECT @SIName=IsNull(Name,'') FROM Person WHERE PersonID=" & VisitedBy & ";")

            lsb.Append(" Update B_ProjectSiteVisits " _
                                & " set  ") _
                                .Append(" ProposalID = ").Append(Me.ProposalID).Append(",") _
                                .Append(" ActionId =").Append(Me.ActionId).Append(",") _
                                .Append(" DueDate = ").Append(GetQuote(Me.DueDate, False)).Append(",") _
                                .Append(" VisitedOn = ").Append(GetQuote(Me.VisitedOn, False)).Append(",") _
                                .Append(" VisitedBy = ").Append(Me.VisitedBy).Append(",") _
                                .Append(" SIName = @SIName ,") _
                                .Append(" Remarks = ").Append(GetQuote(Me.Remarks, False)).Append(",") _
                                .Append(" SiteVisitNumber = ").Append(Me.SiteVisitNumber).Append(",") _
                                .Append(" VisitedByPostId = ").Append(Me.VisitedByPostId).Append(",") _
                                .Append(" FlowID = ").Append(Me.FlowID).Append(",") _
                                .Append(" PublishDate = ").Append(GetQuote(Me.PublishDate, False)).Append(",") _
                                .Append(" VisitType = ").Append(Me.VisitType).Append(",") _
                                .Append(" Category = ").Append(Me.Category.GetHashCode).Append(",") _
                                .Append(" IsArchived = ").Append(Me.IsArchived).Append(",") _
                                .Append(" Status =" & vbTab & " ").Append(CInt(Me.Status))

            ' The WHERE clause depends only on ID, so a loader or Save must have set it first.
            lsb.Append(" where ID= ").Append(Me.ID)

            UpdateData(lsb.ToString(), "TCDataSource", Nothing)

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectSiteVisits", "Update", ex.Message)
            Throw ex
        Finally
            lsb = Nothing

        End Try

    End Function
    ''' <summary>
    ''' Removes every visit row of the proposal inside a transaction. A failure is logged and rolled
    ''' back but not reported to the caller.
    ''' </summary>
    Public Function DeleteByProposalID(ByVal miProposalId As Integer) As Object
        Dim lbActiveTrans As Boolean
        Dim lsSQL As String
        Try
            lbActiveTrans = BeginTrans
            lsSQL = " Delete From B_ProjectSiteVisits where ProposalId = " & miProposalId
            DeleteData(lsSQL.ToString)

            CommitTrans(lbActiveTrans)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectSiteVisits", "DeleteByProposalID", ex.Message)
            RollBackTrans(lbActiveTrans)
        Finally
            lsSQL = Nothing

        End Try
    End Function

    'method returns maximum Id for current proposal
    Public Function GetMaxSiteVisitId(ByVal miProposalId As Integer) As Integer
        ' Returns the largest ID among the proposal's rows, with ISNULL giving 0 when there are
        ' none. If the query throws, the error is logged and the Integer default 0 is returned.
        Dim dsData As DataSet
        Dim sbSQL As New System.Text.StringBuilder

        Try

            sbSQL.Append(" Select Isnull(Max(Id),0) as Id From B_ProjectSiteVisits") _
                        .Append(" Where ProposalID = " & miProposalId)

            dsData = GetData(sbSQL.ToString, "", Nothing, "TCDataSource", Nothing)

            If dsData.Tables(0).Rows.Count > 0 Then
                Return (dsData.Tables(0).Rows(0).Item("Id"))
            Else
                Return (0)
            End If

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectSiteVisits", "GetMaxSiteVisitId", ex.Message)
        Finally
            If dsData IsNot Nothing Then dsData.Dispose()
            dsData = Nothing
            sbSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' The person argument is compared with the visitor's PostID, not with PersonId. msStatus is a
    ''' comma-separated list of enStatus numbers such as "1,2", checked by ToIdList. On an exception
    ''' the error is logged and Nothing is returned.
    ''' </summary>
    Public Function GetOfficerSitevisitList(ByVal piPersonId As Integer, ByVal msStatus As String, Optional ByVal psSortBy As String = " DueDate ", Optional ByVal pbSortAscending As Boolean = True, Optional ByVal pbtFromDate As Date = #1/1/1900#, Optional ByVal pbtToDate As Date = #1/1/1900#) As DataSet
        Dim dsData As DataSet
        Dim sbSql As New System.Text.StringBuilder()
        Try
            sbSql.Append(" SELECT Msg.MsgId,Msg.State,P.PersonId, P.Name,CASE Prop.BCPNO  WHEN '' THEN Prop.TempNo  ELSE Prop.BCPNO END  AS FileNo ") _
            .Append(",IsNull(PROP.ProposalID,0) as ProposalID,SV.Status, PROP.InwardDate, SV.DueDate, SV.VisitedOn, SV.Remarks,SV.VisitType,SV.Category,SV.IsArchived, ") _
            .Append("CASE PROP.BCPNO  WHEN '' THEN PROP.TempNo  ELSE PROP.BCPNO END  AS FileNo ") _
            .Append("FROM Message Msg Inner Join ELLANO_TemplateProposals PROP On PROP.DocID=Msg.MsgId ") _
            .Append("Inner Join B_ProjectSiteVisits SV on SV.ProposalID=Prop.ProposalID ") _
            .Append("Inner Join Person P On P.PersonId=SV.VisitedBy ") _
            .Append(" Where P.PostID=").Append(piPersonId).Append(" And SV.Status In (").Append(ToIdList(msStatus)).Append(")")
            ' A year of 1900 or earlier means no bound. The date goes in as ISO 8601 text, with
            ' the time part as passed.
            If pbtFromDate.Year > 1900 Then
                ' A year of 1900 or earlier leaves a bound off, so the #1/1/1900# defaults mean no
                ' date filter.
                sbSql.Append(" And SV.DueDate >='").Append(pbtFromDate.ToString("yyyy-MM-dd'T'HH:mm:ss.fff", CultureInfo.InvariantCulture)).Append("'")
            End If
            If pbtToDate.Year > 1900 Then
                sbSql.Append(" And SV.DueDate <='").Append(pbtToDate.ToString("yyyy-MM-dd'T'HH:mm:ss.fff", CultureInfo.InvariantCulture)).Append("'")
            End If
            If psSortBy <> "" Then
                sbSql.Append(" Order By ").Append(CheckedSortBy(psSortBy))
                If pbSortAscending <> True Then
                    sbSql.Append(" DESC ")
                Else
                    sbSql.Append(" ASC ")
                End If
            End If
            dsData = GetData(sbSql.ToString, "", Nothing, "TCDataSource", Nothing)
            Return dsData

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectSiteVisits", "GetOfficerSitevisitList", ex.Message)

        Finally
            If dsData IsNot Nothing Then dsData.Dispose()
            dsData = Nothing
            sbSql = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Selects visits on proposals whose ArchitectID is the given person, and shows the visiting
    ''' officer's name from the second Person join. The date sentinel is tested for exact equality
    ''' with #1/1/1900#, unlike the year test in the officer list. The from-date starts at 00:00:00
    ''' and the to-date ends at 23:59:59, so the whole to-day is included whatever time part was
    ''' passed.
    ''' </summary>
    Public Function GetArchitectSitevisitList(ByVal piPersonId As Integer, ByVal msStatus As String, Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psSortBy As String = " DueDate ", Optional ByVal pbSortAscending As Boolean = True) As DataSet
        Dim dsData As DataSet
        Dim sbSql As New System.Text.StringBuilder()
        Try
            sbSql.Append(" SELECT Msg.MsgId,Msg.State,P.PersonId, P1.Name,CASE Prop.BCPNO  WHEN '' THEN Prop.TempNo  ELSE Prop.BCPNO END  AS FileNo  ") _
            .Append(",IsNull(PROP.ProposalID,0) as ProposalID,SV.Status, PROP.InwardDate, SV.Status, SV.DueDate, SV.VisitedOn,SV.VisitType,SV.Category,SV.IsArchived, Remarks ") _
            .Append("FROM Message Msg Inner Join ELLANO_TemplateProposals PROP On PROP.DocID=Msg.MsgId ") _
                .Append("Inner Join B_ProjectSiteVisits SV on SV.ProposalID=Prop.ProposalID ") _
                .Append("Inner Join Person P On P.PersonId=Prop.ArchitectID ") _
            .Append("Inner Join Person P1 On P1.PersonId=SV.VisitedBy ") _
            .Append(" Where P.PersonId=").Append(piPersonId).Append(" And SV.Status In (").Append(ToIdList(msStatus)).Append(")")
            If pdtFromDate <> #1/1/1900# Then
                sbSql.Append(" AND SV.DueDate >= ").Append(GetQuote(pdtFromDate.ToString("MM-dd-yyyy 00:00:00.000"), False))
            End If
            If pdtToDate <> #1/1/1900# Then
                sbSql.Append(" AND SV.DueDate <= ").Append(GetQuote(pdtToDate.ToString("MM-dd-yyyy 23:59:59.000"), False))
            End If
            If psSortBy <> "" Then
                sbSql.Append(" Order By ").Append(CheckedSortBy(psSortBy))
                If pbSortAscending <> True Then
                    sbSql.Append(" DESC ")
                Else
                    sbSql.Append(" ASC ")
                End If
            End If

            dsData = GetData(sbSql.ToString, "", Nothing, "TCDataSource", Nothing)
            Return dsData

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectSiteVisits", "GetArchitectSitevisitList", ex.Message)

        Finally
            If dsData IsNot Nothing Then dsData.Dispose()
            dsData = Nothing
            sbSql = Nothing

        End Try
    End Function
    ''' <summary>
    ''' Returns only rows with status 3, which is Verified in enStatus. It leaves out any visit
    ''' whose ID already appears as a RefID in PM_ActivitySchedule for the same proposal. It also
    ''' selects InspectionType, which the other queries do not read.
    ''' </summary>
    Public Function GetCCSiteInspectionList(ByVal piProposalID As Long) As DataTable
        Dim vsSQL As String
        Dim vdtSiteVisitList As DataTable
        Try
            vsSQL = " Select PSV.ID,ProposalID,DueDate,VisitedOn,PSV.Status, VisitedBy,SIName, PSV.Remarks,SiteVisitNumber, " _
                       & " Replace(SIName, '$', ' ') as Name, Deg.DesignationName,VisitType,PSV.Category,PSV.IsArchived,PSV.VisitedByPostID,PSV.FlowID,PSV.PublishDate,PSV.InspectionType  " _
                       & " From B_ProjectSiteVisits PSV " _
                       & " Inner Join Person P on P.PersonId= PSV.VisitedBy  " _
                       & " Inner Join Designation Deg on Deg.DesignationID= P.DesignID              " _
                       & " where(ProposalID = " & piProposalID _
                       & ") AND PSV.ID NOT IN (SELECT RefID FROM PM_ActivitySchedule WHERE ProposalID =" & piProposalID _
                       & ") AND PSV.Status=3 "
            vsSQL = vsSQL + " Order by PSV.SiteVisitNumber "

            vdtSiteVisitList = GetData(vsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return vdtSiteVisitList

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_SiteVisitDetails", "GetCCSiteInspectionList", ex.Message)
        Finally
            vsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' All (-1) only means "no status filter" in the query methods and is never written to a row.
    ''' Save writes Cancelled to the older rows of the same proposal and action.
    ''' </summary>
    Public Enum enStatus
        All = -1
        NewSiteVisit = 1
        Postponed = 2
        Verified = 3
        Rejected = 4
        Cancelled = 5
        Not_Required = 6
    End Enum
    ''' <summary>
    ''' Stored as these numbers through GetHashCode in Save and Update, so changing a value changes
    ''' what existing rows mean.
    ''' </summary>
    Public Enum enCategory
        Regular = 1
        Plinth = 2
        Intermediate = 3
        Completion = 4
        Surprise = 5
        Complaint_Based = 6
        Periodic = 7
    End Enum

End Class
