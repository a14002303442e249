Imports System.Text
Imports RALNETEC.DataAccess
Imports System.Data.OracleClient
Imports RALNETEC.Utility.Misc

''' <summary>
''' Holds one Mst_ScrutinyFlowTemplate row in private fields. Save, Update and Delete write that row
''' through the shared clsDataAccessFunctions helpers on the "TCDataSource" connection. GetMyDetail
''' and GetNextTemplateStage fill the fields through Ini_MstFlow. The instance must be loaded or
''' populated before Update, which uses miId as its key. GetScrutinyFlow_Process is Shared and reads
''' or writes none of these fields.
''' </summary>
Public Class Mst_ScrutinyFlowTemplate
    ''' <summary>
    ''' Row key. It is set from AddData's result in Save and from the row in Ini_MstFlow, and it is
    ''' the only value Update uses in its WHERE clause.
    ''' </summary>
    Private miId As Integer
    ''' <summary>
    ''' Stored as the enum, but every SQL string here concatenates it with &amp;, which writes the
    ''' enum's underlying number into the statement.
    ''' </summary>
    Private miScrutinyStatus As BP_Proposal_Status.enDrawingState
    ''' <summary>
    ''' Holds a BP_Misc row Id rather than a stage code: CheckExistingTemplate compares this column
    ''' with an Id read from BP_Misc.
    ''' </summary>
    Private miStages As Integer
    Private miDesignationId As Integer
    Private miPersonId As Integer
    Private miPostId As Integer
    Private miOfficeCategory As Integer
    Private miFlag As Integer

    ''' <summary>
    ''' This property and the seven that follow only pass values through. Any integer is accepted,
    ''' including 0 and negatives, and it reaches the SQL text unchanged.
    ''' </summary>
    Public Property [ID]() As Integer
        Get
            Return miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
        End Set
    End Property

    Public Property [ScrutinyStatus]() As BP_Proposal_Status.enDrawingState
        Get
            Return miScrutinyStatus
        End Get
        Set(ByVal Value As BP_Proposal_Status.enDrawingState)
            miScrutinyStatus = Value
        End Set
    End Property

    Public Property [Stages]() As Integer
        Get
            Return miStages
        End Get
        Set(ByVal Value As Integer)
            miStages = Value
        End Set
    End Property

    Public Property [DesignationId]() As Integer
        Get
            Return miDesignationId
        End Get
        Set(ByVal Value As Integer)
            miDesignationId = Value
        End Set
    End Property

    Public Property [PersonId]() As Integer
        Get
            Return miPersonId
        End Get
        Set(ByVal Value As Integer)
            miPersonId = Value
        End Set
    End Property

    Public Property [PostId]() As Integer
        Get
            Return miPostId
        End Get
        Set(ByVal Value As Integer)
            miPostId = Value
        End Set
    End Property

    Public Property [OfficeCategory]() As Integer
        Get
            Return miOfficeCategory
        End Get
        Set(ByVal Value As Integer)
            miOfficeCategory = Value
        End Set
    End Property

    Public Property [Flag]() As Integer
        Get
            Return miFlag
        End Get
        Set(ByVal Value As Integer)
            miFlag = Value
        End Set
    End Property

    ''' <summary>
    ''' Has no declared return type, so it returns Object. The result is the new Id from AddData on
    ''' success and 0 after any exception, so callers can treat 0 as failure. ID is not in the
    ''' column list, so the row's Id comes back through AddData rather than from miId.
    ''' </summary>
    Public Function Save()
        Dim lbTrans As Boolean
        Dim lsSql As String
        Try
            ' The transaction is opened before the insert so that the catch block can roll back
            ' anything AddData began. The Boolean it returns is kept in lbTrans but never read.
            lbTrans = clsDataAccessFunctions.BeginTrans
            ' All seven values are numbers joined straight into the text. For example, status 2,
            ' stage 15 and 0 for the rest gives "VALUES (2,15,0,0,0,0,0)".
            lsSql = "INSERT INTO Mst_ScrutinyFlowTemplate(ScrutinyStatus, Stages, DesignationId, PersonId, PostId, OfficeCategory, Flag " & _
                  ")" & vbCrLf & _
                  "VALUES (" & miScrutinyStatus & "," & miStages & "," & miDesignationId & "," & miPersonId & "," & miPostId & "," & miOfficeCategory & "," & miFlag & ")"

            ' The second, omitted argument takes AddData's own default. Whatever AddData returns
            ' overwrites miId, so the instance now points at the inserted row for a later Update.
            miId = clsDataAccessFunctions.AddData(lsSql, , "TCDataSource")

            ' Commit happens only after AddData has returned. If AddData throws, control jumps to
            ' the rollback, and miId keeps its previous value.
            Call clsDataAccessFunctions.CommitTrans()
            Return miId
        Catch lex As Exception
            Call clsDataAccessFunctions.RollBackTrans()
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "Mst_ScrutinyFlowTemplate", "Save", lex.Message)
            Return 0
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Rewrites all seven data columns of the row whose ID equals miId, so miId must be set first
    ''' by Save, GetMyDetail, GetNextTemplateStage or the ID property. It returns True whenever
    ''' UpdateData and CommitTrans return without throwing, so the result does not show whether any
    ''' row matched.
    ''' </summary>
    Public Function Update()
        Dim lbTrans As Boolean
        Dim lsSql As String
        Try
            lbTrans = clsDataAccessFunctions.BeginTrans
            lsSql = "UPDATE Mst_ScrutinyFlowTemplate SET "
            ' The columns are assigned by name, so their order can differ from the INSERT in Save
            ' without effect. PostId is last only because it carries no trailing comma.
            lsSql += " ScrutinyStatus = " & miScrutinyStatus & "," & vbCrLf _
                & " Stages = " & miStages & "," & vbCrLf _
                & " DesignationId = " & miDesignationId & "," & vbCrLf _
                & " PersonId = " & miPersonId & "," & vbCrLf _
                & " OfficeCategory = " & miOfficeCategory & "," & vbCrLf _
                & " Flag = " & miFlag & "," & vbCrLf _
                & " PostId = " & miPostId
            ' With miId still 0, the statement becomes "WHERE ID = 0".
            lsSql += " WHERE ID = " & miId
            clsDataAccessFunctions.UpdateData(lsSql, "TCDataSource")
            Call clsDataAccessFunctions.CommitTrans()
            Return True
        Catch lex As Exception
            Call clsDataAccessFunctions.RollBackTrans()
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "Mst_ScrutinyFlowTemplate", "Update", lex.Message)
            Return False
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Removes the template's Mst_ScrutinyFlowMapping rows before the template itself, both inside
    ''' one transaction. No mapping row is left with a ScrutinyFlowId that no longer exists. If
    ''' either delete throws, both are rolled back and False is returned.
    ''' </summary>
    Public Function Delete(ByVal piId As Integer)
        Dim lbTrans As Boolean
        Dim lsSql As String
        Try
            lbTrans = clsDataAccessFunctions.BeginTrans
            ' Mapping rows are tied to a template through ScrutinyFlowId, the same join that
            ' GetNextTemplateStage and GetCurrentStage use.
            lsSql = "DELETE Mst_ScrutinyFlowMapping WHERE ScrutinyFlowId = " & piId
            clsDataAccessFunctions.DeleteData(lsSql, "TCDataSource")
            lsSql = "DELETE Mst_ScrutinyFlowTemplate WHERE Id = " & piId
            clsDataAccessFunctions.DeleteData(lsSql, "TCDataSource")
            Call clsDataAccessFunctions.CommitTrans()
            Return True
        Catch lex As Exception
            Call clsDataAccessFunctions.RollBackTrans()
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "Mst_ScrutinyFlowTemplate", "Delete", lex.Message)
            Return False
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Loads the row with the given ID into this instance and returns nothing useful (Nothing). If
    ''' no row matches, the fields keep their previous values, so a caller cannot tell a miss from a
    ''' hit by the result. Errors are logged and rethrown.
    ''' </summary>
    Public Function GetMyDetail(ByVal piID As Integer)
        Dim lsSql As String
        Dim lyDataSet As DataSet
        Try
            lsSql = "SELECT ID, ScrutinyStatus, Stages, DesignationId, PersonId, PostId, OfficeCategory, Flag From Mst_ScrutinyFlowTemplate Where ID = " & piID
            lyDataSet = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            ' Only the first row is used. ID is the key filtered on, so at most one row is
            ' expected.
            If lyDataSet.Tables(0).Rows.Count > 0 Then
                Call Ini_MstFlow(lyDataSet.Tables(0).Rows(0))
            End If
        Catch lex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "Mst_ScrutinyFlowTemplate", "GetMyDetail", lex.Message)
            Throw
        Finally
            lyDataSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Direction for CheckExistingTemplate. NextStep adds 1 to the stage's BP_Misc Code and
    ''' PreviousStep subtracts 1. Any other value leaves the Code as it is.
    ''' </summary>
    Public Enum enSteps
        NextStep = 1
        PreviousStep = 2
    End Enum

    ''' <summary>
    ''' Treats piStages as a BP_Misc Id and reads that row's Type and Code. It shifts Code one step,
    ''' finds the BP_Misc row with the same Type and the shifted Code, and reports whether a
    ''' template exists for that neighbouring stage with the given designation, status and office
    ''' category. Example: Id 40 has Type 7 and Code 3. NextStep looks for Type 7 Code 4, say Id 41,
    ''' then checks for templates with Stages=41. Errors are logged and rethrown.
    ''' </summary>
    Public Function CheckExistingTemplate(ByVal piDesignId As Integer, ByVal piScrutinyStatus As Integer, ByVal piOfficeCategory As Integer, ByVal piStages As Integer, ByVal piStep As enSteps) As Boolean
        Dim myDataSet, lyDataSet, lyDatSet As DataSet
        Dim lsSql As String
        Dim lblnExisting As Boolean = False
        Dim liStage As Integer
        Dim liStageId As Integer
        Dim liType As Integer

        Try
            lsSql = "SELECT Type, Code From BP_Misc Where ID = " & piStages
            lyDataSet = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            ' An Id that is not in BP_Misc gives False without any further query.
            If lyDataSet.Tables(0).Rows.Count > 0 Then
                ' Item returns Object and is converted implicitly to Integer. A DBNull in Type or
                ' Code throws InvalidCastException, which the catch block logs and rethrows.
                liType = lyDataSet.Tables(0).Rows(0).Item("Type")
                liStageId = lyDataSet.Tables(0).Rows(0).Item("Code")
                If piStep = enSteps.NextStep Then
                    liStageId += 1
                ElseIf piStep = enSteps.PreviousStep Then
                    liStageId -= 1
                End If
                ' A shifted Code of 0 or below ends the search with False. For example,
                ' PreviousStep from Code 1 gives 0.
                If liStageId > 0 Then
                    lsSql = "SELECT Id From BP_Misc Where Type = " & liType & " And Code=" & liStageId
                    lyDatSet = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
                    If lyDatSet.Tables(0).Rows.Count > 0 Then
                        liStage = lyDatSet.Tables(0).Rows(0)("Id")
                    Else
                        liStage = 0
                    End If
                    ' Any number of matching template rows gives True. The rows themselves are not
                    ' used.
                    lsSql = "SELECT * From Mst_ScrutinyFlowTemplate Where DesignationId = " & piDesignId & " And ScrutinyStatus=" & piScrutinyStatus _
                        & " And OfficeCategory=" & piOfficeCategory & " And Stages=" & liStage
                    myDataSet = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
                    If myDataSet.Tables(0).Rows.Count > 0 Then
                        lblnExisting = True
                    Else
                        lblnExisting = False
                    End If
                Else
                    lblnExisting = False
                End If
            Else
                lblnExisting = False
            End If
            Return lblnExisting
        Catch lex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "Mst_ScrutinyFlowTemplate", "CheckExistingTemplate", lex.Message)
            Throw
        Finally
            ' Only lyDataSet is cleared. The other two DataSet locals simply go out of scope.
            lyDataSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns templates with the person's and post's names, filtered by every argument greater
    ''' than 0. Zero and negative values mean no filter on that column. Templates with no matching
    ''' Person or Mst_Post row are omitted by the inner joins. On an exception the error is logged,
    ''' nothing is thrown and the function returns Nothing.
    ''' </summary>
    Public Function GetScrutinyFlowList(Optional ByVal piDesignationId As Integer = 0, Optional ByVal piPersonId As Integer = 0, Optional ByVal piPostId As Integer = 0, Optional ByVal piScrutinyStatus As Integer = 0, Optional ByVal piStages As Integer = 0, Optional ByVal piOfficeCategory As Integer = 0) As DataSet
        Dim lsSql As String
        Dim lyDataSet As DataSet
        Try
            ' "Where 1=1" lets every optional filter begin with " And" whether or not an earlier
            ' one was added. The Replace turns each '$' in the stored names into a space for
            ' display.
            lsSql = "SELECT SF.ID, SF.ScrutinyStatus, SF.Stages, SF.DesignationId, SF.PersonId, SF.PostId, SF.OfficeCategory, SF.Flag, " _
                & "Replace(P.Name,'$',' ') as Name, Replace(MP.PostName,'$',' ') as PostName " _
                & "From Mst_ScrutinyFlowTemplate SF " _
                & "Inner Join Person P On P.PersonId=SF.PersonId " _
                & "Inner Join Mst_Post MP On MP.Id=SF.PostId " _
                & "Where 1=1 "
            ' Example: piDesignationId 5 and piPostId 12 with the rest at 0 produce "Where 1=1
            ' And SF.DesignationId=5 And SF.PostId=12".
            If piDesignationId > 0 Then
                lsSql += " And SF.DesignationId=" & piDesignationId
            End If
            If piPersonId > 0 Then
                lsSql += " And SF.PersonId=" & piPersonId
            End If
            If piPostId > 0 Then
                lsSql += " And SF.PostId=" & piPostId
            End If
            If piScrutinyStatus > 0 Then
                lsSql += " And SF.ScrutinyStatus=" & piScrutinyStatus
            End If
            If piStages > 0 Then
                lsSql += " And SF.Stages=" & piStages
            End If
            If piOfficeCategory > 0 Then
                lsSql += " And SF.OfficeCategory=" & piOfficeCategory
            End If
            lyDataSet = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            ' The return value is taken before Finally runs, so clearing lyDataSet there does not
            ' affect what the caller receives.
            Return lyDataSet
        Catch lex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "Mst_ScrutinyFlowTemplate", "GetScrutinyFlowList", lex.Message)
        Finally
            lyDataSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads into this instance the first template that matches the given designation, stage and
    ''' status and has a mapping row for the office. It does not compute a stage itself; the caller
    ''' supplies piStages. Filters at 0 or below are skipped. Errors are logged and swallowed, and a
    ''' miss leaves the fields unchanged.
    ''' </summary>
    Public Function GetNextTemplateStage(ByVal piDesignationId As Integer, ByVal piStages As Integer, ByVal piScrutinyStatus As Integer, ByVal piOfficeId As Integer)
        Dim lsSql As String
        Dim lyDataSet As DataSet
        Try
            lsSql = "SELECT SF.ID, ScrutinyStatus, Stages, DesignationId, PersonId, PostId, OfficeCategory, Flag " _
                & "From Mst_ScrutinyFlowTemplate SF " _
                & "Inner Join Mst_ScrutinyFlowMapping SM On SM.ScrutinyFlowId=SF.Id " _
                & "Where 1 = 1 "
            If piDesignationId > 0 Then
                lsSql += " And SF.DesignationId=" & piDesignationId
            End If
            If piStages > 0 Then
                lsSql += " And SF.Stages=" & piStages
            End If
            If piScrutinyStatus > 0 Then
                lsSql += " And SF.ScrutinyStatus=" & piScrutinyStatus
            End If
            If piOfficeId > 0 Then
                lsSql += " And SM.OfficeId=" & piOfficeId
            End If
            lyDataSet = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            ' Several rows can qualify and no ORDER BY is given, so the row that is loaded is
            ' whichever the database returns first.
            If lyDataSet.Tables(0).Rows.Count > 0 Then
                Call Ini_MstFlow(lyDataSet.Tables(0).Rows(0))
            End If
        Catch lex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "Mst_ScrutinyFlowTemplate", "GetNextTemplateStage", lex.Message)
        Finally
            lyDataSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the Stages value of the first template matching the filters that has a mapping row
    ''' for the office, or 0 when nothing matches. Arguments at 0 or below are left out. With every
    ''' argument 0, it returns the stage of any mapped template. Errors are logged and rethrown.
    ''' </summary>
    Public Function GetCurrentStage(ByVal piDesignationId As Integer, ByVal piPersonId As Integer, ByVal piPostId As Integer, ByVal piScrutinyStatus As Integer, ByVal piOfficeId As Integer) As Integer
        Dim lsSql As String
        Dim lyDataSet As DataSet
        Try
            lsSql = "SELECT Stages From Mst_ScrutinyFlowTemplate SF " _
                  & "Inner Join Mst_ScrutinyFlowMapping SM On SM.ScrutinyFlowId=SF.Id " _
                  & "Where 1=1 "
            If piDesignationId > 0 Then
                lsSql += " And SF.DesignationId=" & piDesignationId
            End If
            If piPersonId > 0 Then
                lsSql += " And SF.PersonId=" & piPersonId
            End If
            If piPostId > 0 Then
                lsSql += " And SF.PostId=" & piPostId
            End If
            If piScrutinyStatus > 0 Then
                lsSql += " And SF.ScrutinyStatus=" & piScrutinyStatus
            End If
            If piOfficeId > 0 Then
                lsSql += " And SM.OfficeId=" & piOfficeId
            End If
            lyDataSet = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            If lyDataSet.Tables(0).Rows.Count > 0 Then
                ' The Object from the row is converted to the Integer return type. A DBNull stage
                ' would throw inside the Try and be logged and rethrown.
                Return lyDataSet.Tables(0).Rows(0).Item("Stages")
            Else
                Return 0
            End If
        Catch lex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "Mst_ScrutinyFlowTemplate", "GetCurrentStage", lex.Message)
            Throw
        Finally
            lyDataSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies the eight columns, by name, into the properties. The row must carry all eight names,
    ''' or Item throws. A DBNull in any of them throws InvalidCastException on conversion. It is
    ''' Friend, so other types in the assembly can fill an instance from their own query rows.
    ''' </summary>
    Friend Sub Ini_MstFlow(ByVal pyDataRow As DataRow)
        Me.ID = pyDataRow.Item("ID")
        Me.ScrutinyStatus = pyDataRow.Item("ScrutinyStatus")
        Me.Stages = pyDataRow.Item("Stages")
        Me.DesignationId = pyDataRow.Item("DesignationId")
        Me.PersonId = pyDataRow.Item("PersonId")
        Me.PostId = pyDataRow.Item("PostId")
        Me.OfficeCategory = pyDataRow.Item("OfficeCategory")
        Me.Flag = pyDataRow.Item("Flag")
    End Sub

    ''' <summary>
    ''' Shared query over messages whose MsgClsId is 6 and MsgSubClsId is 1, joined to their
    ''' document, category, flow, target, proposal, status and architect rows. Each optional filter
    ''' is added only when its argument differs from its default: -1 for integers, "" for strings,
    ''' #1/1/1900# for dates, "ALL" for psCaseTrack, "-1" for psSanctionStatus and None for
    ''' psSubState. It returns the first result table, or Nothing after a logged exception.
    ''' </summary>
    Public Shared Function GetScrutinyFlow_Process(Optional ByVal piMsgTypId As Integer = -1, Optional ByVal piMsgSubTypId As Integer = -1, Optional ByVal piSrcClsId As Integer = -1, Optional ByVal plSrcId As Integer = -1, Optional ByVal piTargetClsId As Integer = -1, Optional ByVal piTargetSubClsId As Integer = -1, Optional ByVal plTargetId As Integer = -1, Optional ByVal psTargetPostID As String = "", Optional ByVal psState As String = "", Optional ByVal psSubState As BP_Proposal_Status.enProposalScrutiny = BP_Proposal_Status.enProposalScrutiny.None, Optional ByVal psFinalState As String = "", Optional ByVal psResponderActive As String = "", Optional ByVal psSortBy As String = " ProposalInwardDate ", Optional ByVal pbSortAscending As Boolean = False, Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psBCPNOLike As String = "", Optional ByVal psCaseTrack As String = "ALL", Optional ByVal psTEMPNoLike As String = "", Optional ByVal psCTSNOLike As String = "", Optional ByVal psMsgSrcPostIds As String = "", Optional ByVal psPlotNo As String = "", Optional ByVal psFinalPlotNo As String = "", Optional ByVal psHissaNo As String = "", Optional ByVal psTikaNo As String = "", Optional ByVal psGutNo As String = "", Optional ByVal psCaseType As String = "", Optional ByVal psAutoDCRRunKey As String = "", Optional ByVal psCaseSubType As String = "", Optional ByVal pdtProposalInwardFromDate As Date = #1/1/1900#, Optional ByVal pdtProposalInwardToDate As Date = #1/1/1900#, Optional ByVal pdtLastModifiedFromDate As Date = #1/1/1900#, Optional ByVal pdtLastModifiedToDate As Date = #1/1/1900#, Optional ByVal pdtStartFromDate As Date = #1/1/1900#, Optional ByVal pdtStartToDate As Date = #1/1/1900#, Optional ByVal piMsgFlowSrcId As Integer = -1, Optional ByVal psSector As String = "", Optional ByVal psSanctionStatus As String = "-1", Optional ByVal psOwnerFname As String = "", Optional ByVal psFlowType As String = "", Optional ByVal msIsPlotVerified As String = "") As DataTable
        ' 350 is only the starting capacity. The StringBuilder grows as the query is appended.
        Dim lsSql As New Text.StringBuilder(350)
        Dim lyDataset As DataSet
        Dim lyDataTable As DataTable
        Try
            lsSql.Append("SELECT Msg.MsgId,Msg.ThreadId, Msg.Subject,LastAccessed, Msg.State, Msg.AlarmSent,Prop.AreaCode ") _
                .Append(",Msg.Rating , Msg.CategoryId, Msg.MsgMedium, Msg.MsgPriority ") _
               .Append(", Msg.MsgCreateDt, Msg.StartDate, Msg.LastModified, Msg.Resolved, Msg.MsgSrcId ") _
               .Append(", MsgDocument.DocId, MsgDocument.IsCheckedOut, MsgDocument.CheckedOutById ") _
               .Append(", MsgDocument.Remarks, isNull(Msg.StatusReason,0) as StatusReason ") _
               .Append(",OC.CategoryID,OC.CategoryName,OC.CategoryShortName,OC.Description ") _
               .Append(",OC.ParentID,OC2.CategoryName AS ParentCategoryName,OC.OrgID ") _
               .Append(",CM.DeptID,CM.Severity,CM.Nature ") _
               .Append(",MT.TargetClsId,MT.TargetSubClsId,MT.TargetId, MT.ResponderActive, MT.TargetType, MT.SentDate ") _
                .Append(",MF.FlowId, MF.InwardNo, MF.OutwardNo,MF.InwardDate,MF.OutwardDate, MF.FlowType ") _
                .Append(",MF.FlowOrder,MF.OriginatorState,MF.ResponderState,MF.PrevFlowId ") _
               .Append(",MF.MsgFlowSrcId, OrgP.Name, MF.FlowStatus  ") _
               .Append(",CASE Prop.BCPNO  WHEN '' THEN Prop.TempNo  ELSE Prop.BCPNO END  AS FileNo ") _
               .Append(",PROP.BCPNO,PROP.CaseType, Prop.OwnerFName,PROP.InwardDate as ProposalInwardDate, PROP.CaseTrack ,PROP.TempNo ") _
               .Append(",Prop.RevNo ,Prop.PlotNo, MsgDocument.CurrentSequence, isNull(PROP.ProposalID,0) as ProposalID,isNull(PROP.PlotArea,0) as PlotArea") _
               .Append(",isNull(Prop.ReservationID,0) as ReservationID, Prop.AutoDCRRunKey,isnull(Prop.ApplicantName, '') as ApplicantName, Prop.CaseSubType, ") _
                .Append("BPS.DwgSubStatus,BPS.DocSubStatus,BPS.SiteSubStatus, BPS.Othersubstatus, BPS.DwgVerifyState, BPS.DwgScrutinyDate ,") _
               .Append("isnull(Prop.OwnerPeth,'') as OwnerPeth, ") _
               .Append(" Prop.ProposedProject, P.Name as ConsultantName, BPS.SanctionStatus,") _
               .Append(" BPS.AcknowlegementNo,") _
               .Append(" BPS.AcknowlegementDate,BPS.ConstructionPeriodStatus,BPS.CourtCasesStatus,BPS.OwnershipVerificationStatus,") _
               .Append(" BPS.IsResubmitRequired , BPS.AutoScrutinyStatus, BPS.AutoScrutinyDate, BPS.AutoScrutinyRemarks, BPS.IsDrawingSigned, BPS.IsCertificateSigned") _
               .Append(" FROM Message Msg ") _
               .Append("INNER JOIN Message$Document MsgDocument ON Msg.MsgId = MsgDocument.DocId ") _
               .Append("LEFT OUTER JOIN CategoryMapping CM ON Msg.CategoryId = CM.CategoryID ") _
               .Append("LEFT OUTER JOIN ObjectCategory OC ON CM.CategoryID = OC.CategoryID ") _
               .Append("LEFT OUTER JOIN ObjectCategory OC2 ON OC.ParentID = OC2.CategoryID ") _
               .Append("LEFT OUTER JOIN Record_Flow MF ON Msg.MsgID = MF.RecId ") _
               .Append("LEFT OUTER JOIN OrgPerson__Info OrgP ON Msg.MsgSrcId = OrgP.Id And Msg.MsgSrcClsId = OrgP.ClsId  ")

            ' These three tables are named with the database behind "TCDataSource" because the
            ' query itself runs on "DataSource". No separator is added between DBUser and the
            ' table name, so any needed one has to be part of DBUser's value.
            lsSql.Append("LEFT OUTER JOIN " & clsFunctions.GetDatabaseName("TCDataSource") & "." & clsDataAccessFunctions.DBUser & "ELLANO_TemplateProposals PROP ON Msg.MsgID = PROP.DocId ")
            lsSql.Append("LEFT OUTER JOIN " & clsFunctions.GetDatabaseName("TCDataSource") & "." & clsDataAccessFunctions.DBUser & "BP_Proposal_AnnexureA1 PropA1 ON PropA1.ProposalId=PROP.ProposalID ")
            lsSql.Append("LEFT OUTER JOIN " & clsFunctions.GetDatabaseName("TCDataSource") & "." & clsDataAccessFunctions.DBUser & "BP_Proposal_Status BPS ON BPS.ProposalID = PROP.ProposalID ")
            ' The target join is placed after Record_Flow because its condition refers to
            ' MF.FlowId. Being outer joins, flows without targets still return rows, with null
            ' target columns.
            lsSql.Append("LEFT OUTER JOIN Record_Flow_Target MT ON MF.FlowId = MT.FlowId ") _
           .Append("LEFT OUTER JOIN Person P ON P.PersonId = PROP.ArchitectId ") _
               .Append("WHERE MsgClsId = 6 AND MsgSubClsId = 1 ")
            If psOwnerFname <> "" Then
                ' Single quotes are doubled so the owner name stays inside the SQL literal. The
                ' surrounding % signs match the name anywhere in OwnerFName.
                lsSql.Append(" AND ( PROP.OwnerFName Like '%" & psOwnerFname.Trim.Replace("'", "''") & "%' ) ")
            End If

            If piMsgTypId <> -1 Then
                lsSql.Append(" AND Msg.MsgTypId = " & piMsgTypId)
            End If
            If piMsgSubTypId <> -1 Then
                lsSql.Append(" AND Msg.MsgSubTypId = " & piMsgSubTypId)
            End If
            If piSrcClsId <> -1 Then
                lsSql.Append(" AND Msg.MsgSrcClsId = " & piSrcClsId)
            End If
            If plSrcId <> -1 Then
                lsSql.Append(" AND Msg.MsgSrcId = " & plSrcId)
            End If

            If piTargetClsId <> -1 Then
                lsSql.Append(" AND MT.TargetClsId = " & piTargetClsId)
            End If
            If piTargetSubClsId <> -1 Then
                lsSql.Append(" AND MT.TargetSubClsId = " & piTargetSubClsId)
            End If
            If plTargetId <> -1 Then
                lsSql.Append(" AND MT.TargetId = " & plTargetId)
            End If

            If psState <> "" Then
                ' psState goes in as the body of an IN list, so callers pass something like
                ' "1,2,5". No quoting is added.
                lsSql.Append(" AND Msg.State IN (" & psState & ") ")
            End If

            ' The psSubState value picks which pair of BP_Proposal_Status columns is filtered, and
            ' its own numeric value is the status that is required. For Drawing, the SQL becomes
            ' "AND BPS.DwgStatus IN (<Drawing's value>)". psFinalState then filters the matching
            ' sub-status column.
            If psSubState > 0 Then
                If psSubState = BP_Proposal_Status.enProposalScrutiny.Document Then
                    lsSql.Append(" AND BPS.DocStatus IN (" & psSubState & ") ")
                    If psFinalState <> "" Then
                        lsSql.Append(" AND BPS.DocSubStatus IN (" & psFinalState & ") ")
                    End If
                ElseIf psSubState = BP_Proposal_Status.enProposalScrutiny.Drawing Then
                    lsSql.Append(" AND BPS.DwgStatus IN (" & psSubState & ") ")
                    If psFinalState <> "" Then
                        ' Only the Drawing branch passes psFinalState through GetQuoteForIn. The
                        ' other branches insert it exactly as given.
                        lsSql.Append(" AND BPS.DwgSubStatus IN (" & clsFunctions.GetQuoteForIn(psFinalState) & ") ")
                    End If
                ElseIf psSubState = BP_Proposal_Status.enProposalScrutiny.SiteVisit Then
                    lsSql.Append(" AND BPS.SiteStatus IN (" & psSubState & ") ")
                    If psFinalState <> "" Then
                        lsSql.Append(" AND BPS.SiteSubStatus IN (" & psFinalState & ") ")
                    End If
                ElseIf psSubState = BP_Proposal_Status.enProposalScrutiny.Payment Then
                    lsSql.Append(" AND BPS.PaymentStatus IN (" & psSubState & ") ")
                    If psFinalState <> "" Then
                        lsSql.Append(" AND BPS.PaymentSubStatus IN (" & psFinalState & ") ")
                    End If
                ElseIf psSubState = BP_Proposal_Status.enProposalScrutiny.Other Then
                    lsSql.Append(" AND BPS.OtherStatus IN (" & psSubState & ") ")
                    If psFinalState <> "" Then
                        lsSql.Append(" AND BPS.OtherSubStatus IN (" & psFinalState & ") ")
                    End If
                ElseIf psSubState = BP_Proposal_Status.enProposalScrutiny.ConstructionPeriod Then
                    ' For this branch and the two after it, both conditions test the same column,
                    ' so a row passes only when that column equals the enum's value and also
                    ' appears in psFinalState.
                    lsSql.Append(" AND BPS.ConstructionPeriodStatus  IN (" & psSubState & ") ")
                    If psFinalState <> "" Then
                        lsSql.Append(" AND BPS.ConstructionPeriodStatus  IN (" & psFinalState & ") ")
                    End If
                ElseIf psSubState = BP_Proposal_Status.enProposalScrutiny.CourtCases Then
                    lsSql.Append(" AND BPS.CourtCasesStatus  IN (" & psSubState & ") ")
                    If psFinalState <> "" Then
                        lsSql.Append(" AND BPS.CourtCasesStatus  IN (" & psFinalState & ") ")
                    End If
                ElseIf psSubState = BP_Proposal_Status.enProposalScrutiny.OwnershipVerification Then
                    lsSql.Append(" AND BPS.OwnershipVerificationStatus IN (" & psSubState & ") ")
                    If psFinalState <> "" Then
                        lsSql.Append(" AND BPS.OwnershipVerificationStatus IN (" & psFinalState & ") ")
                    End If
                End If
            End If


            ' Trim makes " -1 " disable the filter as well. Any other text is used as a raw IN
            ' list.
            If Trim(psSanctionStatus) <> "-1" Then
                lsSql.Append(" AND BPS.SanctionStatus IN (" & psSanctionStatus & ") ")
            End If

            If psResponderActive <> "" Then
                ' ResponderActive values go through GetQuoteForIn, unlike the numeric lists that
                ' are inserted raw.
                lsSql.Append(" AND MT.ResponderActive IN (" & clsFunctions.GetQuoteForIn(psResponderActive) & ") ")
            End If

            ' Lower bounds are formatted at 00:00:00.000 and upper bounds at 23:59:59.000, so each
            ' From/To pair includes the whole of both end days. The format is month first. Because
            ' #1/1/1900# is the "unused" sentinel, that exact date cannot be used as a bound.
            If pdtFromDate <> #1/1/1900# Then
                lsSql.Append(" AND Msg.MsgCreateDt >= " & clsFunctions.GetQuote(pdtFromDate.ToString("MM-dd-yyyy 00:00:00.000"), False))
            End If
            If pdtToDate <> #1/1/1900# Then
                lsSql.Append(" AND Msg.MsgCreateDt <= " & clsFunctions.GetQuote(pdtToDate.ToString("MM-dd-yyyy 23:59:59.000"), False))
            End If
            If pdtLastModifiedFromDate <> #1/1/1900# Then
                lsSql.Append(" AND Msg.LastModified >= " & clsFunctions.GetQuote(pdtLastModifiedFromDate.ToString("MM-dd-yyyy 00:00:00.000"), False))
            End If
            If pdtLastModifiedToDate <> #1/1/1900# Then
                lsSql.Append(" AND Msg.LastModified <= " & clsFunctions.GetQuote(pdtLastModifiedToDate.ToString("MM-dd-yyyy 23:59:59.000"), False))
            End If
            If pdtStartFromDate <> #1/1/1900# Then
                lsSql.Append(" AND Msg.StartDate >= " & clsFunctions.GetQuote(pdtStartFromDate.ToString("MM-dd-yyyy 00:00:00.000"), False))
            End If
            If pdtStartToDate <> #1/1/1900# Then
                lsSql.Append(" AND Msg.StartDate <= " & clsFunctions.GetQuote(pdtStartToDate.ToString("MM-dd-yyyy 23:59:59.000"), False))
            End If
            If pdtProposalInwardFromDate <> #1/1/1900# Then
                lsSql.Append(" AND PROP.InwardDate >= " & clsFunctions.GetQuote(pdtProposalInwardFromDate.ToString("MM-dd-yyyy 00:00:00.000"), False))
            End If
            If pdtProposalInwardToDate <> #1/1/1900# Then
                lsSql.Append(" AND PROP.InwardDate <= " & clsFunctions.GetQuote(pdtProposalInwardToDate.ToString("MM-dd-yyyy 23:59:59.000"), False))
            End If
            ' The three number searches are combined into one parenthesised OR group, so a
            ' proposal matching any supplied value passes. The nested branches only leave out the
            ' terms that are empty. Example: BCPNO "12" and run key "K" give "( PROP.BCPNO Like
            ' '%12%' OR PROP.AutoDCRRunKey Like '%K%' )". A psTEMPNoLike of spaces alone enters
            ' this block but adds nothing.
            If psBCPNOLike.Trim() <> "" Or psTEMPNoLike <> "" Or psAutoDCRRunKey <> "" Then
                If psBCPNOLike.Trim <> "" Then
                    If psTEMPNoLike.Trim <> "" Then
                        If psAutoDCRRunKey.Trim <> "" Then
                            lsSql.Append(" AND ( PROP.BCPNO Like '%" & psBCPNOLike.Trim.Replace("'", "''") & "%' OR  PROP.TEMPNO Like '%" & psTEMPNoLike.Trim.Replace("'", "''") & "%' OR PROP.AutoDCRRunKey Like '%" & psAutoDCRRunKey.Trim.Replace("'", "''") & "%' ) ")
                        Else
                            lsSql.Append(" AND ( PROP.BCPNO Like '%" & psBCPNOLike.Trim.Replace("'", "''") & "%' OR  PROP.TEMPNO Like '%" & psTEMPNoLike.Trim.Replace("'", "''") & "%' ) ")
                        End If
                    Else
                        If psAutoDCRRunKey.Trim <> "" Then
                            lsSql.Append(" AND ( PROP.BCPNO Like '%" & psBCPNOLike.Trim.Replace("'", "''") & "%' OR PROP.AutoDCRRunKey Like '%" & psAutoDCRRunKey.Trim.Replace("'", "''") & "%' ) ")
                        Else
                            lsSql.Append(" AND ( PROP.BCPNO Like '%" & psBCPNOLike.Trim.Replace("'", "''") & "%' ) ")
                        End If
                    End If
                Else
                    If psTEMPNoLike.Trim <> "" Then
                        If psAutoDCRRunKey.Trim <> "" Then
                            lsSql.Append(" AND ( PROP.TEMPNO Like '%" & psTEMPNoLike.Trim.Replace("'", "''") & "%' OR PROP.AutoDCRRunKey Like '%" & psAutoDCRRunKey.Trim.Replace("'", "''") & "%' ) ")
                        Else
                            lsSql.Append(" AND ( PROP.TEMPNO Like '%" & psTEMPNoLike.Trim.Replace("'", "''") & "%' ) ")
                        End If
                    Else
                        If psAutoDCRRunKey.Trim <> "" Then
                            lsSql.Append(" AND ( PROP.AutoDCRRunKey Like '%" & psAutoDCRRunKey.Trim.Replace("'", "''") & "%' ) ")
                        End If
                    End If
                End If
            End If

            If psCaseTrack <> "ALL" Then
                ' An exact match on CaseTrack, unlike the LIKE searches around it.
                lsSql.Append(" AND PROP.CaseTrack = '" & psCaseTrack.Replace("'", "''") & "'")
            End If
            If psCaseType.Trim <> "" Then
                lsSql.Append(" AND PROP.CaseType = '" & psCaseType.Replace("'", "''") & "'")
            End If
            If psTargetPostID.Trim <> "" Then
                ' psTargetPostID and psMsgSrcPostIds are inserted as raw IN-list bodies, such as
                ' "3,8".
                lsSql.Append(" AND MT.TARGETPOSTID IN (" & psTargetPostID & " ) ")
            End If

            If psMsgSrcPostIds.Trim <> "" Then
                lsSql.Append(" AND Msg.MsgSrcPostId IN (" & psMsgSrcPostIds & " ) ")
            End If

            If psCTSNOLike.Trim() <> "" Then
                ' The CTS, plot, final plot, hissa, tika and gut numbers use a trailing % only, so
                ' they match values that start with the input. OwnerFName and the file numbers
                ' match the input anywhere.
                lsSql.Append(" AND PROP.CTSNO Like '" & psCTSNOLike.Trim.Replace("'", "''") & "%'")
            End If
            If psPlotNo.Trim <> "" Then
                lsSql.Append(" AND PROP.PlotNo Like '" & psPlotNo.Trim.Replace("'", "''") & "%'")
            End If
            If psFinalPlotNo.Trim <> "" Then
                lsSql.Append(" AND PROP.FinalPlotNo Like '" & psFinalPlotNo.Trim.Replace("'", "''") & "%'")
            End If
            If psHissaNo.Trim <> "" Then
                lsSql.Append(" AND PROP.HissaNo Like '" & psHissaNo.Trim.Replace("'", "''") & "%'")
            End If
            If psTikaNo.Trim <> "" Then
                lsSql.Append(" AND PROP.TikaNo Like '" & psTikaNo.Trim.Replace("'", "''") & "%'")
            End If
            If psGutNo.Trim <> "" Then
                lsSql.Append(" AND PROP.GutNo Like '" & psGutNo.Trim.Replace("'", "''") & "%'")
            End If
            If psCaseSubType.Trim <> "" Then
                ' psCaseSubType, psSector, psFlowType and msIsPlotVerified are each inserted as
                ' raw IN-list bodies.
                lsSql.Append(" AND PROP.CaseSubType in(" & psCaseSubType.Trim & ")")
            End If

            If piMsgFlowSrcId <> -1 Then
                lsSql.Append(" AND MF.MsgFlowSrcId = " & piMsgFlowSrcId)
            End If

            If psSector.Trim <> "" Then
                lsSql.Append(" AND PROP.Sector In (" & psSector & ")")
            End If

            If Trim(psFlowType) <> "" Then
                lsSql.Append(" AND MF.FlowType In ( ").Append(psFlowType).Append(")")
            End If
            If msIsPlotVerified <> "" Then
                lsSql.Append(" AND BPS.IsPlotVerified IN (").Append(msIsPlotVerified).Append(") ")
            End If
            ' psSortBy is inserted as given. Its default " ProposalInwardDate " is a column alias
            ' from the SELECT list. The default pbSortAscending of False appends DESC. An empty
            ' psSortBy drops the ORDER BY, and pbSortAscending is then ignored.
            If psSortBy <> "" Then
                lsSql.Append(" Order By ").Append(psSortBy)
                If pbSortAscending = False Then
                    lsSql.Append(" DESC ")
                End If
            End If

            ' This runs on the "DataSource" connection, unlike every other query in the class.
            lyDataset = clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "DataSource", Nothing)
            lyDataTable = lyDataset.Tables(0)

        Catch lex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "Mst_ScrutinyFlowTemplate", "GetScrutinyFlow_Process", lex.Message)
        Finally

        End Try
        ' This Return sits after the Try block. After a logged exception, lyDataTable is still
        ' Nothing, so the caller receives Nothing rather than the exception.
        Return lyDataTable
    End Function
End Class
