' Stores and queries affidavit records, one row per proposal, year and quarter, each with three
' attachment flags and a final status. The private fields hold one record. Ini_Process fills them
' from a database row, and GetDetailsById uses it to load a record by Id. Save, Update and Delete
' write the fields back by building SQL from them, and Update and Delete key on Id. The list and
' check methods filter the table by proposal, year, quarter and flag values, and pass every
' comma-separated numeric filter through ToIdList first. GetAffidavitPendingList runs two lookup
' queries to build a proposal id list, then picks one of four final queries by affidavit status.
Option Explicit On

Imports RALNETEC.DataAccess
Imports RALNETEC.Utility
Imports RALNETEC.HR.HDAL
Imports System.Text
Public Class B_ProjectAffidavits
    ''' <summary>
    ''' Record key. Save fills it from the insert result and Ini_Process fills it from a row; Update
    ''' and Delete use it in their WHERE clause.
    ''' </summary>
    Private miId As Integer
    Private miProposalId As Integer
    Private miYears As Integer
    ''' <summary>
    ''' Written to the database as its numeric value. Ini_Process reads it back through CInt before
    ''' converting to the enum.
    ''' </summary>
    Private miQuarterType As clsEnums.enQuaterType
    ''' <summary>
    ''' The three attachment flags are stored as Short codes. GetAffidavitPendingList treats 0, 3 or
    ''' null as matching its Pending filter and 4 on all three flags as its Varified filter.
    ''' </summary>
    Private miIsArchitect As Short
    Private miIsDeveloper As Short
    Private miIsSitePhoto As Short
    Private miFinalStatus As Short

    Public Property Id() As Integer
        Get
            Return miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
        End Set
    End Property

    Public Property ProposalId() As Integer
        Get
            Return miProposalId
        End Get
        Set(ByVal Value As Integer)
            miProposalId = Value
        End Set
    End Property
    Public Property Years() As Integer
        Get
            Return miYears
        End Get
        Set(ByVal Value As Integer)
            miYears = Value
        End Set
    End Property
    Public Property QuarterType() As clsEnums.enQuaterType
        Get
            Return miQuarterType
        End Get
        Set(ByVal Value As clsEnums.enQuaterType)
            miQuarterType = Value
        End Set
    End Property
    Public Property IsArchitect() As Short
        Get
            Return miIsArchitect
        End Get
        Set(ByVal Value As Short)
            miIsArchitect = Value
        End Set
    End Property
    Public Property IsDeveloper() As Short
        Get
            Return miIsDeveloper
        End Get
        Set(ByVal Value As Short)
            miIsDeveloper = Value
        End Set
    End Property
    Public Property IsSitePhoto() As Short
        Get
            Return miIsSitePhoto
        End Get
        Set(ByVal Value As Short)
            miIsSitePhoto = Value
        End Set
    End Property
    Public Property FinalStatus() As Short
        Get
            Return miFinalStatus
        End Get
        Set(ByVal Value As Short)
            miFinalStatus = Value
        End Set
    End Property
    ''' <summary>
    ''' Inserts the current field values as a new row and stores the value returned by AddData in
    ''' Id. Id itself is not in the column list. On any exception it rolls back, logs, and does not
    ''' rethrow, so Id keeps its earlier value.
    ''' </summary>
    Public Function Save()
        Try
            Dim lsSQL As String
            ' Values are concatenated straight into the VALUES list in the same order as the
            ' column list, so a new column must be added at the same position in both.
            lsSQL = "Insert Into B_ProjectAffidavits " & _
                    "(ProposalId, Years, QuarterType, " & _
                    "IsArchitect, IsDeveloper, IsSitePhoto, FinalStatus ) " & _
                    "VALUES (" & _
                    miProposalId & "," & _
                    miYears & "," & _
                    miQuarterType & "," & _
                    miIsArchitect & "," & _
                    miIsDeveloper & "," & _
                    miIsSitePhoto & "," & _
                    miFinalStatus & ")"
            ' The result of AddData becomes the new Id. The commit that follows runs only if this
            ' call did not throw.
            Id = clsDataAccessFunctions.AddData(lsSQL.ToString, "B_PropRejection", "DataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(True, "DataSource")
        Catch ex As Exception
            ' The rollback and log replace the exception, and the caller gets no error.
            clsDataAccessFunctions.RollBackTrans(True, "DataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "B_ProjectAffidavits", "Save", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns every affidavit row for one proposal, optionally limited to a comma-separated list
    ''' of years. On error it logs and returns Nothing.
    ''' </summary>
    Public Function GetAffedavitList(ByVal piProposalid As Integer, Optional ByVal psYears As String = "") As DataTable
        Dim ldtbData As DataTable
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append(" Select Id, ProposalId, Years, QuarterType, IsArchitect, IsDeveloper, IsSitePhoto, FinalStatus ") _
                .Append(" From B_ProjectAffidavits ") _
                .Append(" Where  ProposalId =").Append(piProposalid)
            ' A blank psYears means no year filter. Otherwise ToIdList turns, for example, " 2019,
            ' 2020" into "2019,2020", giving "AND Years In (2019,2020)".
            If Trim(psYears) <> "" Then
                lsSQL.Append(" AND Years In (").Append(ToIdList(psYears)).Append(")")
            End If
            ' Sorting by Years, then QuarterType, then Id puts a proposal's rows in period order,
            ' with rows of the same period in insert order.
            lsSQL.Append(" Order By Years,QuarterType,Id Asc")
            ' Uses the first table of the returned DataSet.
            ldtbData = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return ldtbData
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectAffidavits", "GetAffedavitList", ex.Message)
        Finally
            If ldtbData IsNot Nothing Then ldtbData.Dispose()
            ldtbData = Nothing
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Counts how many distinct years have affidavit rows for the proposal. For example, rows for
    ''' 2019, 2019 and 2020 give 2. On error it logs and returns 0, the Integer default.
    ''' </summary>
    Public Function GetTotalNoOfYearCount(ByVal piProposalid As Integer) As Integer
        Dim ldtbData As DataTable
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append(" Select Distinct Years ") _
                .Append(" From B_ProjectAffidavits ") _
                .Append(" Where  ProposalId =").Append(piProposalid)
            ldtbData = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return ldtbData.Rows.Count
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectAffidavits", "GetTotalNoOfYearCount", ex.Message)
        Finally
            If ldtbData IsNot Nothing Then ldtbData.Dispose()
            ldtbData = Nothing
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Runs the same distinct-years query as GetTotalNoOfYearCount but returns the table itself,
    ''' one row per year. On error it returns Nothing.
    ''' </summary>
    Public Function GetTotalNoOfYears(ByVal piProposalid As Integer) As DataTable
        Dim ldtbData As DataTable
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append(" Select Distinct Years ") _
                .Append(" From B_ProjectAffidavits ") _
                .Append(" Where  ProposalId =").Append(piProposalid)
            ldtbData = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return ldtbData
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectAffidavits", "GetTotalNoOfYears", ex.Message)
        Finally
            If ldtbData IsNot Nothing Then ldtbData.Dispose()
            ldtbData = Nothing
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads one record into this object's fields by Id. If no row matches, the fields keep their
    ''' previous values. Nothing is returned.
    ''' </summary>
    Public Function GetDetailsById(ByVal piid As Integer)
        Dim ldtbData As DataTable
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append(" Select Id, ProposalId, Years, QuarterType, IsArchitect, IsDeveloper, IsSitePhoto, FinalStatus ") _
                .Append(" From B_ProjectAffidavits ") _
                .Append(" Where  Id =").Append(piid)
            ldtbData = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            ' Only the first row is used, because Id selects a single record.
            If ldtbData.Rows.Count > 0 Then
                Call Ini_Process(ldtbData.Rows(0))
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectAffidavits", "GetDetailsById", ex.Message)
        Finally
            If ldtbData IsNot Nothing Then ldtbData.Dispose()
            ldtbData = Nothing
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Normalizes a comma-separated list of whole numbers by parsing each trimmed item as Long and
    ''' joining them again. For example, " 1, 02 ,3" becomes "1,2,3". An empty string, an empty item
    ''' such as in "1,,2", or a non-numeric item makes Long.Parse throw, and the calling method's
    ''' Catch then logs the error.
    ''' </summary>
    Private Shared Function ToIdList(ByVal psValues As String) As String
        Dim lsItems() As String = psValues.Split(","c)
        For i As Integer = 0 To lsItems.Length - 1
            ' Writing back the parsed value means only digits and an optional sign reach the SQL
            ' text.
            lsItems(i) = Long.Parse(lsItems(i).Trim()).ToString()
        Next
        Return String.Join(",", lsItems)
    End Function
    ''' <summary>
    ''' Copies one B_ProjectAffidavits row into the fields. Column lookup by name is
    ''' case-insensitive in DataRow, so "ID" matches the selected "Id". A DBNull in any column fails
    ''' the implicit conversion and throws.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        Id = pyDataRow("ID")
        ProposalId = pyDataRow("ProposalID")
        Years = pyDataRow("Years")
        ' CInt converts the stored number first, and the result is then assigned to the enum
        ' property.
        QuarterType = CInt(pyDataRow("QuarterType"))
        IsArchitect = pyDataRow("IsArchitect")
        IsDeveloper = pyDataRow("IsDeveloper")
        IsSitePhoto = pyDataRow("IsSitePhoto")
        FinalStatus = pyDataRow("FinalStatus")
    End Sub
    ''' <summary>
    ''' Overwrites every column except ProposalId for the row whose Id equals miId. Unlike the other
    ''' methods, it rethrows after logging, so callers see failures. It does not begin or commit a
    ''' transaction itself.
    ''' </summary>
    Public Function Update()
        Dim lstrSQL As New StringBuilder
        Try
            ' Columns are joined with commas, and the last one, IsSitePhoto, has none, so the
            ' WHERE clause can follow directly.
            lstrSQL.Append(" Update B_ProjectAffidavits set  ") _
               .Append(" Years = ").Append(clsFunctions.GetQuote(Years, False)).Append(",") _
               .Append(" QuarterType = ").Append(CInt(miQuarterType)).Append(",") _
               .Append(" IsArchitect = ").Append(miIsArchitect).Append(",") _
               .Append(" IsDeveloper = ").Append(miIsDeveloper).Append(",") _
               .Append(" FinalStatus = ").Append(miFinalStatus).Append(",") _
               .Append(" IsSitePhoto = ").Append(miIsSitePhoto)
            lstrSQL.Append(" Where  Id= ").Append(miId)

            clsDataAccessFunctions.UpdateData(lstrSQL.ToString, "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectAffidavits", "Update", ex.Message)
            Throw ex
        Finally
            lstrSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Deletes the row whose Id equals miId inside a transaction. On error it rolls back and logs
    ''' without rethrowing. The fields are left as they were, so the object still holds the deleted
    ''' values.
    ''' </summary>
    Public Function Delete()
        Try
            clsDataAccessFunctions.BeginTrans("DataSource")
            Dim lsSQL As String = "Delete From B_ProjectAffidavits WHERE Id = " & miId
            clsDataAccessFunctions.DeleteData(lsSQL, "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(True, "DataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(True, "DataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "B_ProjectAffidavits", "Delete", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lists proposals that have at least one affidavit row, because the inner join to
    ''' B_ProjectAffidavits drops the others. DISTINCT collapses a proposal's several affidavit rows
    ''' into one line, and rows are ordered by BCPNO. On error it returns Nothing.
    ''' </summary>
    Public Function GetProposalAffedavitList(Optional ByVal piProposalid As Integer = 0) As DataTable
        Dim ldtbData As DataTable
        Dim lsSQL As New StringBuilder
        Try
            ' "Where 1=1" lets the optional filter below always start with AND.
            lsSQL.Append(" Select  Distinct BP.ProposalId, MsgId, BCPNO, ArchitectTypeName, CaseType, ApplicantName, InwardDate,ProposalStatus ") _
                .Append(" From ELLANO_TemplateProposals BP ") _
                .Append(" Inner Join Message Msg On Msg.MsgId=BP.DocId ") _
                .Append(" Inner Join B_ProjectAffidavits PA On PA.ProposalId=BP.ProposalId ") _
                .Append(" Where  1=1 ")
            ' A value of 0 or below leaves out the proposal filter, so every proposal with
            ' affidavits is returned.
            If piProposalid > 0 Then
                lsSQL.Append(" AND BP.ProposalId In (").Append(piProposalid).Append(")")
            End If
            lsSQL.Append(" Order By BCPNO Asc")
            ldtbData = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return ldtbData
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectAffidavits", "GetProposalAffedavitList", ex.Message)
        Finally
            If ldtbData IsNot Nothing Then ldtbData.Dispose()
            ldtbData = Nothing
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Selects the final query in GetAffidavitPendingList. Pending, Varified and None each have
    ''' their own branch, and any other value, including Approved, uses the branch that filters on
    ''' the attachment-flag lists.
    ''' </summary>
    Public Enum enAffidavitStatus
        Pending = 1
        Approved = 2
        Varified = 3
        None = 4
    End Enum
    ''' <summary>
    ''' Get affidavit proposal list on the basis of selected message type, subtype and affidavit status
    ''' </summary>
    Public Function GetAffidavitPendingList(ByVal iMsgTypeId As Integer, ByVal iMsgSubTypeId As Integer, _
                                             ByVal psProposalStatus As String, ByVal psCaseTrack As String, _
                                             ByVal psYears As String, ByVal psQuater As String, _
                                             ByVal AffidavitStatus As enAffidavitStatus, _
                                             Optional ByVal psArchitectId As String = "", _
                                             Optional ByVal piProposalid As Integer = 0, _
                                             Optional ByVal psArchitectAttached As String = "1", _
                                             Optional ByVal psDeveloperAttached As String = "1", _
                                             Optional ByVal psSiteAttached As String = "1", _
                                             Optional ByVal psDEId As String = "", _
                                             Optional ByVal psFinalStatus As String = "") As DataTable
        ' Builds its result in three steps. Two lookup queries collect candidate proposal ids,
        ' those ids are joined into one comma list, and a final query chosen by AffidavitStatus
        ' filters those proposals against their affidavit rows for one year and quarter.
        ' psProposalStatus and psQuater must be non-empty numeric lists, because ToIdList throws
        ' on an empty string. On any error it logs and returns Nothing.
        Dim ldtbAffidavitStatus, ldtbAffidavitNotgenerated As DataTable
        Dim lsProposalIds As String
        Dim ldtbData As DataTable
        Dim lsSQL As String
        Try
            ' Optional lists are normalized only when non-blank, so a blank value means no filter
            ' later. The two required lists are always normalized.
            psProposalStatus = ToIdList(psProposalStatus)
            psQuater = ToIdList(psQuater)
            If Trim(psArchitectId) <> "" Then
                psArchitectId = ToIdList(psArchitectId)
            End If
            If Trim(psDEId) <> "" Then
                psDEId = ToIdList(psDEId)
            End If
            If Trim(psFinalStatus) <> "" Then
                psFinalStatus = ToIdList(psFinalStatus)
            End If
            ' The first lookup returns the ParentProposalID of rows with message type 3, subtype 2
            ' and status 1 whose parent matches the caller's message type, subtype, case track,
            ' status list and, optionally, architect list. The subquery's IN( is left open here
            ' and closed by one of the two branches below.
            lsSQL = "Select BP.ParentProposalID as ProposalId From ELLANO_TemplateProposals BP " & _
              "Inner Join Message Msg On Msg.MsgId=BP.DocID " & _
              "Where Msg.MsgTypId=3 And Msg.MsgSubTypId=2 " & _
              "And BP.ProposalStatus=1 And BP.ParentProposalID IN" & _
              "(Select BP.ProposalId From ELLANO_TemplateProposals BP " & _
              "Inner Join Message Msg On Msg.MsgId=BP.DocId " & _
              "Where Msg.MsgTypId=" & iMsgTypeId & _
              " And Msg.MsgSubTypId=" & iMsgSubTypeId & _
              " And BP.CaseTrack='" & Replace(psCaseTrack, "'", "''") & "'" & _
              " And BP.ProposalStatus In (" & psProposalStatus & ")"
            ' With an architect filter, the closing parenthesis comes after the extra condition.
            ' Without one, it closes the subquery directly.
            If Trim(psArchitectId) <> "" Then
                lsSQL = lsSQL & " And BP.ArchitectId IN (" & psArchitectId & "))"
            Else
                lsSQL = lsSQL & ")"
            End If

            ldtbAffidavitStatus = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)

            ' The second lookup returns proposals with message type 3, subtype 0, case track 'RT'
            ' and status 3 that do not appear as a parent in the same kind of subquery as the
            ' first lookup. Two parentheses are left open for the branches below to close.
            lsSQL = "Select BP.ProposalId From ELLANO_TemplateProposals BP " & _
                    "Inner Join Message Msg On Msg.MsgId=BP.DocID " & _
                    " Where Msg.MsgTypId=3 And Msg.MsgSubTypId=0 And BP.CaseTrack='RT' And BP.ProposalStatus=3 " & _
                    "And BP.ProposalID Not In ( " & _
                    "Select BP.ParentProposalID From ELLANO_TemplateProposals BP " & _
                    "Inner Join Message Msg On Msg.MsgId=BP.DocID " & _
                    "Where Msg.MsgTypId=3 And Msg.MsgSubTypId=2 " & _
                    "And BP.ParentProposalID IN( " & _
                    "Select BP.ProposalId From ELLANO_TemplateProposals BP " & _
                    "Inner Join Message Msg On Msg.MsgId=BP.DocId " & _
                    "Where Msg.MsgTypId=" & iMsgTypeId & _
                    " And Msg.MsgSubTypId=" & iMsgSubTypeId & _
                    " And BP.CaseTrack='" & Replace(psCaseTrack, "'", "''") & "'" & _
                    " And BP.ProposalStatus In (" & psProposalStatus & ")"
            ' The architect list is applied twice: inside the nested subquery, and again on the
            ' outer proposals after both parentheses are closed.
            If Trim(psArchitectId) <> "" Then
                lsSQL = lsSQL & " And BP.ArchitectId IN (" & psArchitectId & ")))" & _
                                "  And BP.ArchitectId IN (" & psArchitectId & ")"
            Else
                lsSQL = lsSQL & "))"
            End If

            ldtbAffidavitNotgenerated = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)

            ' Ids from the first lookup come first, then ids from the second. For example, 5 and 8
            ' from the first and 12 from the second give "5,8,12". The same id can appear in both.
            If ldtbAffidavitStatus.Rows.Count > 0 Then
                For i As Integer = 0 To ldtbAffidavitStatus.Rows.Count - 1
                    If i = 0 Then
                        lsProposalIds = ldtbAffidavitStatus.Rows(i).Item("ProposalId")
                    Else
                        lsProposalIds = lsProposalIds & "," & ldtbAffidavitStatus.Rows(i).Item("ProposalId")
                    End If
                Next
                If ldtbAffidavitNotgenerated.Rows.Count > 0 Then
                    For i As Integer = 0 To ldtbAffidavitNotgenerated.Rows.Count - 1
                        lsProposalIds = lsProposalIds & "," & ldtbAffidavitNotgenerated.Rows(i).Item("ProposalId")
                    Next
                End If
            Else
                If ldtbAffidavitNotgenerated.Rows.Count > 0 Then
                    For i As Integer = 0 To ldtbAffidavitNotgenerated.Rows.Count - 1
                        If i = 0 Then
                            lsProposalIds = ldtbAffidavitNotgenerated.Rows(i).Item("ProposalId")
                        Else
                            lsProposalIds = lsProposalIds & "," & ldtbAffidavitNotgenerated.Rows(i).Item("ProposalId")
                        End If
                    Next
                Else
                    ' With no ids from either lookup, "-1" keeps the IN list below non-empty so
                    ' the final SQL still parses.
                    lsProposalIds = "-1"
                End If
            End If

            ' The Pending branch uses left joins, so a proposal with no affidavit row still
            ' matches through the IS NULL alternatives. It matches when any one of the three flags
            ' is 0, 3 or null. psQuater follows "=" here, so it must hold a single value. psYears
            ' is compared as a quoted string, with single quotes doubled.
            If AffidavitStatus = enAffidavitStatus.Pending Then
                lsSQL = "Select Distinct BP.ProposalID, BP.DocId, BP.BCPNO, BP.ArchitectTypeName, BP.CaseType, BP.RevNo, BP.InwardDate " & _
                        "From ELLANO_TemplateProposals BP " & _
                        "Left Outer Join B_ProjectAffidavits PA On PA.ProposalId=BP.ProposalID " & _
                        "Left Outer Join Mst_PostArea MP On MP.LocationId=BP.AreaCode " & _
                        "Where BP.ProposalId IN (" & lsProposalIds & ") And (PA.Years='" & Replace(psYears, "'", "''") & "' or PA.Years Is Null) " & _
                        "And (PA.QuarterType=" & psQuater & " or PA.QuarterType Is Null) " & _
                        "And ((IsArchitect IN (0,3) or IsArchitect is null) " & _
                        "or (IsDeveloper IN (0,3) or IsDeveloper Is Null) " & _
                        " or (IsSitePhoto IN (0,3) or IsSitePhoto Is Null)) "
                If Trim(psDEId) <> "" Then
                    lsSQL = lsSQL & " And MP.PostId IN (" & psDEId & ")"
                End If
                ' Because PA.FinalStatus is null for proposals without an affidavit row, adding
                ' this filter removes those proposals from the left-join result.
                If Trim(psFinalStatus) <> "" Then
                    lsSQL = lsSQL & " And PA.FinalStatus IN (" & psFinalStatus & ")"
                End If
            ElseIf AffidavitStatus = enAffidavitStatus.Varified Then
                ' Varified requires an affidavit row for the exact year and quarter, through the
                ' inner join, with all three flags equal to 4.
                lsSQL = "Select Distinct BP.ProposalID, BP.DocId, BP.BCPNO, BP.ArchitectTypeName, BP.CaseType, BP.RevNo, BP.InwardDate " & _
                        "From ELLANO_TemplateProposals BP " & _
                        "Inner Join B_ProjectAffidavits PA On PA.ProposalId=BP.ProposalID " & _
                        "Left Outer Join Mst_PostArea MP On MP.LocationId=BP.AreaCode " & _
                        "Where BP.ProposalId IN (" & lsProposalIds & ") And (PA.Years='" & Replace(psYears, "'", "''") & "') " & _
                        "And PA.QuarterType=" & psQuater & _
                        " And IsArchitect=4 And IsDeveloper=4 And IsSitePhoto=4 "
                If Trim(psDEId) <> "" Then
                    lsSQL = lsSQL & " And MP.PostId IN (" & psDEId & ")"
                End If
                If Trim(psFinalStatus) <> "" Then
                    lsSQL = lsSQL & " And PA.FinalStatus IN (" & psFinalStatus & ")"
                End If
            ElseIf AffidavitStatus = enAffidavitStatus.None Then
                ' None keeps the year and quarter matching of the Pending branch, including
                ' proposals with no affidavit row, but applies no flag condition.
                lsSQL = "Select Distinct BP.ProposalID, BP.DocId, BP.BCPNO, BP.ArchitectTypeName, BP.CaseType, BP.RevNo, BP.InwardDate " & _
                        "From ELLANO_TemplateProposals BP " & _
                        "Left Outer Join B_ProjectAffidavits PA On PA.ProposalId=BP.ProposalID " & _
                        "Left Outer Join Mst_PostArea MP On MP.LocationId=BP.AreaCode " & _
                        "Where BP.ProposalId IN (" & lsProposalIds & ") And (PA.Years='" & Replace(psYears, "'", "''") & "' or PA.Years Is Null) " & _
                        "And (PA.QuarterType=" & psQuater & " or PA.QuarterType Is Null) "
                If Trim(psDEId) <> "" Then
                    lsSQL = lsSQL & " And MP.PostId IN (" & psDEId & ")"
                End If
                If Trim(psFinalStatus) <> "" Then
                    lsSQL = lsSQL & " And PA.FinalStatus IN (" & psFinalStatus & ")"
                End If
            Else
                ' Every other status requires an affidavit row for the year and quarter whose
                ' flags are in the caller's lists, each "1" by default. The lists pass through
                ' ToIdList, so an empty list throws.
                lsSQL = "Select Distinct BP.ProposalID, BP.DocId, BP.BCPNO, BP.ArchitectTypeName, BP.CaseType, BP.RevNo, BP.InwardDate " & _
                        "From ELLANO_TemplateProposals BP " & _
                        "Inner Join B_ProjectAffidavits PA On PA.ProposalId=BP.ProposalID " & _
                        "Left Outer Join Mst_PostArea MP On MP.LocationId=BP.AreaCode " & _
                        "Where BP.ProposalId IN (" & lsProposalIds & ") And (PA.Years='" & Replace(psYears, "'", "''") & "') " & _
                        "And PA.QuarterType=" & psQuater & _
                        " And IsArchitect IN (" & ToIdList(psArchitectAttached) & ") And IsDeveloper IN (" & ToIdList(psDeveloperAttached) & ") And IsSitePhoto IN ( " & ToIdList(psSiteAttached) & ")"
                If Trim(psDEId) <> "" Then
                    lsSQL = lsSQL & " And MP.PostId IN (" & psDEId & ")"
                End If
                If Trim(psFinalStatus) <> "" Then
                    lsSQL = lsSQL & " And PA.FinalStatus IN (" & psFinalStatus & ")"
                End If
            End If

            ' Each branch leaves lsSQL holding a complete statement, so this single call runs
            ' whichever query was chosen.
            ldtbData = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return ldtbData
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectAffidavits", "GetAffidavitPendingList", ex.Message)
        Finally
            If ldtbData IsNot Nothing Then ldtbData.Dispose()
            ldtbData = Nothing
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns True when at least one affidavit row matches the proposal and the optional year,
    ''' quarter and attachment filters. On error the Catch logs and the function falls through,
    ''' returning False.
    ''' </summary>
    Public Function CheckAffidavit(ByVal piProposalid As Integer, ByVal psYears As String, ByVal psQuater As String, Optional ByVal psAttachType As String = "") As Boolean
        Dim ldtbData As DataTable
        Dim lsSQL As New StringBuilder
        Dim lbVisible As Boolean = False
        Try
            lsSQL.Append(" Select Id, ProposalId, Years, QuarterType, IsArchitect, IsDeveloper, IsSitePhoto, FinalStatus ") _
                .Append(" From B_ProjectAffidavits ") _
                .Append(" Where  ProposalId =").Append(piProposalid)
            If Trim(psYears) <> "" Then
                lsSQL.Append(" AND Years In (").Append(ToIdList(psYears)).Append(")")
            End If
            If Trim(psQuater) <> "" Then
                lsSQL.Append(" AND QuarterType In (").Append(ToIdList(psQuater)).Append(")")
            End If
            ' One attachment list is applied to all three flags. For example, "4" requires
            ' IsArchitect, IsDeveloper and IsSitePhoto all to be 4.
            If Trim(psAttachType) <> "" Then
                Dim lsAttachType As String = ToIdList(psAttachType)
                lsSQL.Append(" AND IsArchitect In (").Append(lsAttachType).Append(") And IsDeveloper In (").Append(lsAttachType).Append(") And IsSitePhoto IN (").Append(lsAttachType).Append(") ")
            End If


            ldtbData = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            ' Only whether rows exist matters, not how many.
            If ldtbData.Rows.Count > 0 Then
                lbVisible = True
            Else
                lbVisible = False
            End If
            Return lbVisible
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectAffidavits", "CheckAffidavit", ex.Message)
        Finally
            If ldtbData IsNot Nothing Then ldtbData.Dispose()
            ldtbData = Nothing
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Applies the same filters as CheckAffidavit but returns the whole DataSet instead of a yes/no
    ''' answer. On error it returns Nothing.
    ''' </summary>
    Public Function GetAffidavitByStatus(ByVal piProposalid As Integer, ByVal psYears As String, ByVal psQuater As String, Optional ByVal psAttachType As String = "") As DataSet
        Dim ldtsData As DataSet
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append(" Select Id, ProposalId, Years, QuarterType, IsArchitect, IsDeveloper, IsSitePhoto, FinalStatus ") _
                .Append(" From B_ProjectAffidavits ") _
                .Append(" Where  ProposalId =").Append(piProposalid)
            If Trim(psYears) <> "" Then
                lsSQL.Append(" AND Years In (").Append(ToIdList(psYears)).Append(")")
            End If
            If Trim(psQuater) <> "" Then
                lsSQL.Append(" AND QuarterType In (").Append(ToIdList(psQuater)).Append(")")
            End If
            If Trim(psAttachType) <> "" Then
                Dim lsAttachType As String = ToIdList(psAttachType)
                lsSQL.Append(" AND IsArchitect In (").Append(lsAttachType).Append(") And IsDeveloper In (").Append(lsAttachType).Append(") And IsSitePhoto IN (").Append(lsAttachType).Append(") ")
            End If

            ' Unlike the other queries, the DataSet is returned as-is, not its first table.
            ldtsData = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing)
            Return ldtsData
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectAffidavits", "GetAffidavitByStatus", ex.Message)
        Finally
            If ldtsData IsNot Nothing Then ldtsData.Dispose()
            ldtsData = Nothing
            lsSQL = Nothing
        End Try
    End Function
End Class
