' Holds one token-assignment row for a proposal and moves it to and from the B_TokenAssignment
' table through clsDataAccessFunctions, using SQL built as strings. Save sets the proposal's
' existing tokens to status 2, inserts a new row and keeps the returned Id. Update then writes the
' scrutiny fields back to the row with that Id. GetMyDetail and GetTokenDetailByProposalId fill
' the fields through Ini_Details, or set Id to 0 when no row matches. The other functions return
' DataSets or a string for lists, daily numbering and joined reports, and pass caller-supplied
' lists and sort text through GetSqlInList and GetSqlOrderBy.
Imports Microsoft.VisualBasic
Imports System

Imports RALNETEC.DataAccess
Imports RALNETEC.Verification


Public Class B_TokenAssignment

    Private miId As Integer
    Private miProposalId As Integer
    Private mi As Integer
    Private miTokenNo As Integer
    Private mdtTokenDate As DateTime
    ''' <summary>
    ''' Token status is kept as a 16-bit value. Save uses status 2 for tokens that a newer token for
    ''' the same proposal has replaced.
    ''' </summary>
    Private miTokenStatus As Int16
    Private mdtAutoScrutinyDate As DateTime
    Private mdtScrutinyStartDate As DateTime
    Private mdtScrutinyEndDate As DateTime
    Private msScrutinyRemarks As String
    Private miAttachmentId As Int32
    Private miScrutinyStatus As Int32

#Region "Properties"
    ''' <summary>
    ''' Chooses which query GetSubmittedFiles_AutoScrutiny builds. OldTB, value 0, is the default
    ''' there.
    ''' </summary>
    Public Enum enDBStructure
        OldTB = 0
        NewTB = 1
    End Enum
    Property Id() As Integer
        Get
            Return miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
        End Set
    End Property

    Property ProposalId() As Integer
        Get
            Return miProposalId
        End Get
        Set(ByVal Value As Integer)
            miProposalId = Value
        End Set
    End Property

    Property TokenNo() As Integer
        Get
            Return miTokenNo
        End Get
        Set(ByVal Value As Integer)
            miTokenNo = Value
        End Set
    End Property

    Property TokenDate() As DateTime
        Get
            Return mdtTokenDate
        End Get
        Set(ByVal Value As DateTime)
            mdtTokenDate = Value
        End Set
    End Property


    Property TokenStatus() As Int16
        Get
            Return miTokenStatus
        End Get
        Set(ByVal Value As Int16)
            miTokenStatus = Value
        End Set

    End Property

    Property AutoScrutinyDate() As DateTime
        Get
            Return mdtAutoScrutinyDate
        End Get
        Set(ByVal value As DateTime)
            mdtAutoScrutinyDate = value
        End Set
    End Property

    Property ScrutinyStartDate() As DateTime
        Get
            Return mdtScrutinyStartDate
        End Get
        Set(ByVal Value As DateTime)
            mdtScrutinyStartDate = Value
        End Set
    End Property

    Property ScrutinyEndDate() As DateTime
        Get
            Return mdtScrutinyEndDate
        End Get
        Set(ByVal Value As DateTime)
            mdtScrutinyEndDate = Value
        End Set
    End Property

    Property ScrutinyRemarks() As String
        Get
            Return msScrutinyRemarks
        End Get
        Set(ByVal Value As String)
            msScrutinyRemarks = Value
        End Set
    End Property

    Property AttachmentId() As Int32
        Get
            Return miAttachmentId
        End Get
        Set(ByVal Value As Int32)
            miAttachmentId = Value
        End Set
    End Property

    Property ScrutinyStatus() As Int32
        Get
            Return miScrutinyStatus
        End Get
        Set(ByVal Value As Int32)
            miScrutinyStatus = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Has no As clause, so it returns Object: the new Id on success, or 0 after a rollback and an
    ''' error-log entry. Callers should test the result for 0, because exceptions are not passed on.
    ''' </summary>
    Function Save()
        Dim lbSuccess As Boolean
        Dim lsSql As String
        Try
            lbSuccess = clsDataAccessFunctions.BeginTrans("DataSource")
            ' Runs before the insert so that earlier tokens of the proposal stop matching lookups
            ' that filter on other statuses, such as GetTokenDetailByProposalId with its default
            ' "0". For ProposalId 15 the statement ends in "Where ProposalId=15".
            lsSql = " Update  B_TokenAssignment Set TokenStatus=2 Where ProposalId=" & ProposalId
            clsDataAccessFunctions.UpdateData(lsSql.ToString(), "TCDataSource")
            ' Column order and value order must match one to one: ProposalId, TokenNo, TokenDate,
            ' TokenStatus, then the three scrutiny dates, remarks, AttachmentId and
            ' ScrutinyStatus. A new column must go into both lists at the same position. Date
            ' properties that were never set keep DateTime.MinValue and are quoted like any other
            ' date.
            lsSql = "INSERT INTO B_TokenAssignment(" & _
                            "ProposalId, TokenNo , TokenDate , TokenStatus , AutoScrutinyDate, ScrutinyStartDate, ScrutinyEndDate, ScrutinyRemarks,  AttachmentId, ScrutinyStatus " & _
                            ")" & vbCrLf & _
                            "VALUES (" & _
                            ProposalId & "," & TokenNo & "," & clsFunctions.GetQuote(TokenDate)
            lsSql = lsSql & "," & TokenStatus & "," & clsFunctions.GetQuote(AutoScrutinyDate) & "," & clsFunctions.GetQuote(ScrutinyStartDate) & "," & clsFunctions.GetQuote(ScrutinyEndDate) & "," & _
                            clsFunctions.GetQuote(msScrutinyRemarks) & "," & miAttachmentId & "," & miScrutinyStatus & ")"


            ' The value returned by AddData becomes this object's Id. Update later uses it to
            ' target the same row.
            miId = clsDataAccessFunctions.AddData(lsSql, "Save", "TCDataSource")
            lbSuccess = True
            clsDataAccessFunctions.CommitTrans(lbSuccess, "DataSource")
            Return miId

        Catch ex As Exception
            lbSuccess = True
            clsDataAccessFunctions.RollBackTrans(lbSuccess, "DataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_TokenAssignment", "Save", ex.Message) 'log report 
            ' 0 also means "no row" after a lookup, so the two cases look the same to a caller.
            Return 0
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Writes only the scrutiny dates, remarks, ScrutinyStatus and TokenStatus. ProposalId,
    ''' TokenNo, TokenDate and AttachmentId are never changed here. The row is chosen by miId alone,
    ''' so a Save or a load must come first. After a failed lookup miId is 0 and the statement
    ''' targets Id = 0.
    ''' </summary>
    Function Update()
        Dim lsSQL As String
        Try
            lsSQL = " UPDate B_TokenAssignment set " & _
                        "  AutoScrutinyDate = " & clsFunctions.GetQuote(AutoScrutinyDate) & _
                        ", ScrutinyStartDate = " & clsFunctions.GetQuote(ScrutinyStartDate) & _
                        ", ScrutinyEndDate = " & clsFunctions.GetQuote(ScrutinyEndDate) & _
                        ", ScrutinyRemarks = " & clsFunctions.GetQuote(ScrutinyRemarks) & _
                        ", ScrutinyStatus = " & ScrutinyStatus & ", TokenStatus =" & TokenStatus & " Where Id = " & miId
            clsDataAccessFunctions.UpdateData(lsSQL.ToString(), "TCDataSource")

        Catch ex As Exception
            ' Unlike the other methods, this logs the error and then raises it again, so callers
            ' of Update must handle exceptions.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_TokenAssignment", "Update", ex.Message)    'log reportError
            Throw ex
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads by primary key. When no row matches, only Id is reset to 0 and every other field keeps
    ''' its earlier value. Callers should therefore check Id rather than the other properties. The
    ''' function returns nothing useful.
    ''' </summary>
    Function GetMyDetail(ByVal piId As Integer)
        Try
            Dim lsSQL As String
            lsSQL = "Select Id, ProposalId, TokenNo , TokenDate , TokenStatus , AutoScrutinyDate, ScrutinyStartDate, ScrutinyEndDate, ScrutinyRemarks,  AttachmentId , ScrutinyStatus From B_TokenAssignment " & _
                " Where Id=" & piId
            Dim lODs As DataSet

            lODs = clsDataAccessFunctions.GetData(lsSQL, , , "TCDataSource")
            If lODs.Tables(0).Rows.Count > 0 Then
                Call Ini_Details(lODs.Tables(0).Rows(0))
            Else
                Id = 0
            End If

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_TokenAssignment", "GetDetailByProposalId", ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' psTokenStatus is a comma-separated list of statuses. For example "0,1" becomes "TokenStatus
    ''' IN (0,1)". With Top 1 and Order By Id DESC, the newest matching token of the proposal is
    ''' loaded.
    ''' </summary>
    Function GetTokenDetailByProposalId(ByVal piProposalId As Integer, Optional ByVal psTokenStatus As String = "0")
        Try
            Dim lsSQL As String
            lsSQL = "Select top 1 Id, ProposalId, TokenNo , TokenDate , TokenStatus , AutoScrutinyDate, ScrutinyStartDate, ScrutinyEndDate, ScrutinyRemarks,  AttachmentId , ScrutinyStatus  From B_TokenAssignment " & _
                " Where ProposalId=" & piProposalId
            ' A malformed list makes GetSqlInList throw before any query runs. The catch below
            ' logs it, and Id is not reset, so the object keeps whatever it held before.
            lsSQL &= " And TokenStatus IN (" & GetSqlInList(psTokenStatus) & ")"
            lsSQL &= " Order By Id DESC "

            Dim lODs As DataSet

            lODs = clsDataAccessFunctions.GetData(lsSQL, , , "TCDataSource")
            If lODs.Tables(0).Rows.Count > 0 Then
                Call Ini_Details(lODs.Tables(0).Rows(0))
            Else
                Id = 0
            End If

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_TokenAssignment", "GetTokenDetailByProposalId", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies each column by name through implicit conversion into the typed properties. If a
    ''' column holds DBNull and the conversion fails, the exception stops the copy midway. Fields
    ''' assigned before that column are already overwritten, and the calling loader logs the error.
    ''' </summary>
    Friend Sub Ini_Details(ByVal pyDataRow As DataRow)
        Id = pyDataRow("Id")
        ProposalId = pyDataRow("ProposalId")
        TokenNo = pyDataRow("TokenNo")
        TokenDate = pyDataRow("TokenDate")
        TokenStatus = pyDataRow("TokenStatus")
        AutoScrutinyDate = pyDataRow("AutoScrutinyDate")
        ScrutinyStartDate = pyDataRow("ScrutinyStartDate")
        ScrutinyEndDate = pyDataRow("ScrutinyEndDate")
        ScrutinyRemarks = pyDataRow("ScrutinyRemarks")
        AttachmentId = pyDataRow("AttachmentId")
        ScrutinyStatus = pyDataRow("ScrutinyStatus")

    End Sub
    ''' <summary>
    ''' Returns every token row, newest Id first. The "1=1" condition lets further " And" filters be
    ''' appended without checking for a first condition. On error it logs and returns Nothing.
    ''' </summary>
    Function GetTokenList() As DataSet
        Dim lsSQL As String
        Try
            lsSQL = "Select Id, ProposalId, TokenNo , TokenDate , TokenStatus , AutoScrutinyDate, ScrutinyStartDate , ScrutinyEndDate, ScrutinyRemarks,  AttachmentId, ScrutinyStatus  From B_TokenAssignment " & _
                   " Where 1=1 "
            lsSQL &= " Order By Id DESC "

            Dim lODs As DataSet
            lODs = clsDataAccessFunctions.GetData(lsSQL, , , "TCDataSource")
            Return lODs
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_TokenAssignment", "GetTokenList", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Numbers tokens per calendar day by counting the rows whose TokenDate lies in the day of
    ''' pdtDate and adding one. With three tokens already on that day it returns 4. The count
    ''' includes rows at status 2, so replaced tokens still use up numbers. On error it logs and
    ''' returns the Integer default 0.
    ''' </summary>
    Function GetNextTokenNo(ByVal pdtDate As DateTime) As Integer
        Dim lsSQL As String
        Try
            Dim liTotal As Integer
            lsSQL = "Select Count(Id) as Total From B_TokenAssignment " & _
                                " Where  TokenDate >= " & clsFunctions.GetQuote(pdtDate.ToString("MM-dd-yyyy 00:00:00.000"))
            lsSQL &= " And TokenDate <= " & clsFunctions.GetQuote(pdtDate.ToString("MM-dd-yyyy 23:59:59.000"))
            Dim lODs As DataSet
            lODs = clsDataAccessFunctions.GetData(lsSQL, , , "TCDataSource")
            liTotal = lODs.Tables(0).Rows(0).Item("Total")
            liTotal = liTotal + 1
            Return liTotal

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_TokenAssignment", "GetNextTokenNo", ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' OldTB reads proposals from ELLANO_TemplateProposals. NewTB reads them from B_ProjectDetails
    ''' and joins Organisation, which adds the ULB, OrgID and OrgNm columns. Each filter is added
    ''' only when its argument is not blank. Errors, including bad list or sort values, are logged
    ''' and Nothing is returned.
    ''' </summary>
    Public Function GetSubmittedFiles_AutoScrutiny(Optional ByVal msScrutinyStatus As String = "" _
                                               , Optional ByVal bGetSingleRecord As Boolean = False _
                                               , Optional ByVal msTokenStatus As String = "" _
                                               , Optional ByVal psSortBy As String = " TokenDate, TokenNo " _
                                               , Optional ByVal pbSortAscending As Boolean = False _
                                               , Optional psDwgSubStatus As String = "" _
                                               , Optional ByVal psQueueNumber As String = "" _
                                               , Optional ByVal enTabDbstructure As enDBStructure = enDBStructure.OldTB _
                                               , Optional ByVal psDataSource As String = "TCDataSource") As DataSet
        Try
            ' Both branches return the same column names (ProposalID, FileNo, CaseType, RevNo,
            ' Path and so on), so callers can read either result the same way. NewTB reaches these
            ' names through aliases.
            If (enTabDbstructure = enDBStructure.OldTB) Then
                Dim lsSQL As String
                ' With bGetSingleRecord set, Top 1 together with the Order By below returns the
                ' first row under the chosen sort.
                If bGetSingleRecord = True Then
                    ' FileNo uses TempNo only when BCPNO is an empty string. A NULL BCPNO fails
                    ' the WHEN test and falls to ELSE, giving NULL. Path joins FolderName and the
                    ' run key, with slashes in the key turned into underscores: folder F and key
                    ' A/B give F/A_B. The status join keeps only ScrutinyMode 0 or 1.
                    lsSQL = " Select Top 1 BP.ProposalID, CASE BP.BCPNO  WHEN '' THEN BP.TempNo  ELSE BP.BCPNO END  AS FileNo , " & _
                        "CaseType, RevNo, FolderName+'/'+Replace(AutoDCRRunKey,'/','_') as Path, AutoScrutinyStatus, BPS.AutoScrutinyDate, " & _
                        "AutoScrutinyRemarks, QueueNumber, TokenDate" & _
                        " From ELLANO_TemplateProposals BP" & _
                        " Inner Join BP_Proposal_Status BPS On BPS.ProposalId=BP.ProposalID AND ScrutinyMode IN(0,1)" & _
                        " Inner Join B_TokenAssignment TA On TA.ProposalId=BP.ProposalId " & _
                        " Where 1=1 "
                    If Trim(msScrutinyStatus) <> "" Then
                        lsSQL &= " And AutoScrutinyStatus IN (" & GetSqlInList(msScrutinyStatus) & ")"
                    End If
                    If Trim(msTokenStatus) <> "" Then
                        lsSQL &= " And TokenStatus IN (" & GetSqlInList(msTokenStatus) & ")"
                    End If
                    If Trim(psDwgSubStatus) <> "" Then
                        lsSQL &= " And BPS.DwgSubStatus IN (" & GetSqlInList(psDwgSubStatus) & ")"
                    End If
                    If Trim(psQueueNumber) <> "" Then
                        ' Each single quote in the queue number is doubled inside the literal, so
                        ' O'1 is sent as 'O''1'.
                        lsSQL &= " And QueueNumber ='" & Replace(psQueueNumber, "'", "''") & "'"
                    End If

                Else
                    lsSQL = "SELECT BP.ProposalID, " & _
                                "CASE BP.BCPNO  WHEN '' THEN BP.TempNo  ELSE BP.BCPNO END  AS FileNo , " & _
                                "CaseType, RevNo, FolderName+'/'+Replace(AutoDCRRunKey,'/','_') as Path, AutoScrutinyStatus, BPS.AutoScrutinyDate, " & _
                                "AutoScrutinyRemarks, QueueNumber, TokenDate" & _
                                " FROM ELLANO_TEmplateProposals BP" & _
                                " Inner Join BP_Proposal_Status BPS On BPS.ProposalId=BP.ProposalID AND ScrutinyMode IN(0,1)" & _
                                " INNER JOIN B_TokenAssignment TA On TA.ProposalId=BP.ProposalId" & _
                                " WHERE 1=1"

                    If Trim(msScrutinyStatus) <> "" Then
                        lsSQL &= " And AutoScrutinyStatus IN (" & GetSqlInList(msScrutinyStatus) & ")"
                    End If
                    If Trim(msTokenStatus) <> "" Then
                        lsSQL &= " And TokenStatus IN (" & GetSqlInList(msTokenStatus) & ")"
                    End If
                    If Trim(psDwgSubStatus) <> "" Then
                        lsSQL &= " And BPS.DwgSubStatus IN (" & GetSqlInList(psDwgSubStatus) & ")"
                    End If
                    If Trim(psQueueNumber) <> "" Then
                        lsSQL &= " And QueueNumber ='" & Replace(psQueueNumber, "'", "''") & "'"
                    End If
                End If

                ' DESC is added once at the end, so it applies only to the last sort column. The
                ' default " TokenDate, TokenNo " with pbSortAscending False gives TokenDate
                ' ascending and TokenNo descending.
                If psSortBy <> "" Then
                    lsSQL = lsSQL & " Order By " & GetSqlOrderBy(psSortBy)
                    If pbSortAscending = False Then
                        lsSQL = lsSQL & "  DESC "
                    End If
                End If

                Dim lods As DataSet
                ' psDataSource picks the connection. Only this method lets the caller choose it.
                lods = clsDataAccessFunctions.GetData(lsSQL, , , psDataSource)
                Return lods
            Else
                Dim lsSQL As String
                If bGetSingleRecord = True Then
                    ' This branch reads FileNo, RevisionNo and FolderPath from B_ProjectDetails
                    ' and aliases them to the names OldTB returns. The inner join on Organisation
                    ' drops any proposal whose OrgID has no matching Organisation row.
                    lsSQL = " Select Top 1 BP.ProposalID, CASE BP.FileNo  WHEN '' THEN BP.TempNo  ELSE BP.FileNo END  AS FileNo , " & _
                        "CaseType, BP.RevisionNo as RevNo,  FolderPath as Path, AutoScrutinyStatus, BPS.AutoScrutinyDate, " & _
                        "AutoScrutinyRemarks, QueueNumber, TokenDate,Org.OrgShortNm AS ULB,BP.OrgId AS OrgID,OrgNm AS OrgNm" & _
                        " From B_ProjectDetails BP" & _
                        " Inner Join BP_Proposal_Status BPS On BPS.ProposalId=BP.ProposalID AND ScrutinyMode IN(0,1)" & _
                        " INNER JOIN B_TokenAssignment TA On TA.ProposalId=BP.ProposalId" & _
                        " INNER JOIN Organisation ORG ON ORG.OrgId = BP.OrgID" & _
                        " Where 1=1"
                    If Trim(msScrutinyStatus) <> "" Then
                        lsSQL &= " And AutoScrutinyStatus IN (" & GetSqlInList(msScrutinyStatus) & ")"
                    End If
                    If Trim(msTokenStatus) <> "" Then
                        lsSQL &= " And TokenStatus IN (" & GetSqlInList(msTokenStatus) & ")"
                    End If
                    If Trim(psDwgSubStatus) <> "" Then
                        lsSQL &= " And BPS.DwgSubStatus IN (" & GetSqlInList(psDwgSubStatus) & ")"
                    End If
                    If Trim(psQueueNumber) <> "" Then
                        lsSQL &= " And QueueNumber ='" & Replace(psQueueNumber, "'", "''") & "'"
                    End If
                Else
                    lsSQL = " SELECT BP.ProposalID, " & _
                                 "CASE BP.FileNo  WHEN '' THEN BP.TempNo  ELSE BP.FileNo END  AS FileNo , " & _
                                 "CaseType, BP.RevisionNo as RevNo,  FolderPath as Path, AutoScrutinyStatus, BPS.AutoScrutinyDate, " & _
                                 "AutoScrutinyRemarks, QueueNumber, TokenDate,Org.OrgShortNm AS ULB,BP.OrgId AS OrgID,OrgNm AS OrgNm" & _
                                 " FROM B_ProjectDetails BP" & _
                                 " Inner Join BP_Proposal_Status BPS On BPS.ProposalId=BP.ProposalID AND ScrutinyMode IN(0,1) " & _
                                 " INNER JOIN B_TokenAssignment TA On TA.ProposalId=BP.ProposalId" & _
                                 " INNER JOIN Organisation ORG ON ORG.OrgId = BP.OrgID" & _
                                 " Where 1=1"

                    If Trim(msScrutinyStatus) <> "" Then
                        lsSQL &= " And AutoScrutinyStatus IN (" & GetSqlInList(msScrutinyStatus) & ")"
                    End If
                    If Trim(msTokenStatus) <> "" Then
                        lsSQL &= " And TokenStatus IN (" & GetSqlInList(msTokenStatus) & ")"
                    End If
                    If Trim(psDwgSubStatus) <> "" Then
                        lsSQL &= " And BPS.DwgSubStatus IN (" & GetSqlInList(psDwgSubStatus) & ")"
                    End If
                    If Trim(psQueueNumber) <> "" Then
                        lsSQL &= " And QueueNumber ='" & Replace(psQueueNumber, "'", "''") & "'"
                    End If
                End If
                ' The sort handling is the same as in the OldTB branch, including DESC affecting
                ' only the last column.
                If psSortBy <> "" Then
                    lsSQL = lsSQL & " Order By " & GetSqlOrderBy(psSortBy)
                    If pbSortAscending = False Then
                        lsSQL = lsSQL & " DESC "
                    End If
                End If
                Dim lods As DataSet
                lods = clsDataAccessFunctions.GetData(lsSQL, , , psDataSource)
                Return lods
            End If

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "B_TokenAssignment", "GetSubmittedFiles_AutoScrutiny", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns one string listing the matching tokens, separated by " , ", or an empty string when
    ''' none match. On error it logs and returns Nothing. The two arguments are single integers
    ''' placed straight into the IN lists, so they do not go through GetSqlInList.
    ''' </summary>
    Function GetBussyTokenList(ByVal piTokenStatus As Int32, ByVal piAutoScrutinyStatus As Int32) As String
        Dim lsSql As String
        Dim lods As DataSet
        Dim liCont As Integer
        Dim lsTokenDetail As String
        Try
            ' CONVERT style 102 gives yyyy.mm.dd, and removing the dots leaves yyyymmdd. Token 4
            ' is therefore shown as yyyymmdd-4 followed by the run key in parentheses. When the
            ' date or number is NULL, ISNULL shows "-" in place of that part.
            lsSql = "Select Isnull(Replace(CONVERT(NVARCHAR, TA.TokenDate,102),'.','') + '-' + CAST(TA.TokenNo as varchar),'-') + ' (' + BP.AutoDCRRunKey + ')'  as TokenNo  " & _
                    "From B_TokenAssignment TA " & _
                    "Inner Join BP_Proposal_Status BPS On BPS.ProposalId=TA.ProposalId " & _
                    " Inner Join ELLANO_TemplateProposals BP On BP.ProposalId=BPS.ProposalId " & _
                    " Where 1=1 "
            lsSql = lsSql & " And AutoScrutinyStatus IN (" & piAutoScrutinyStatus & ")"
            lsSql = lsSql & " And TokenStatus IN (" & piTokenStatus & ")"
            lods = clsDataAccessFunctions.GetData(lsSql, , , "TCDataSource")

            If lods.Tables(0).Rows.Count > 0 Then
                ' The first label starts the string and each later label is appended after the
                ' separator.
                For liCont = 0 To lods.Tables(0).Rows.Count - 1

                    If liCont = 0 Then
                        lsTokenDetail = lods.Tables(0).Rows(liCont).Item("TokenNo")
                    Else
                        lsTokenDetail = lsTokenDetail & " , " & lods.Tables(0).Rows(liCont).Item("TokenNo")
                    End If
                Next

            Else
                lsTokenDetail = ""
            End If
            Return lsTokenDetail

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_TokenAssignment", "GetBussyTokenList", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' #1/1/1900# acts as the "not given" value for both dates. The from-date keeps it as an open
    ''' start, while the to-date is replaced by Now below.
    ''' </summary>
    Public Function GetTokenProposalList(Optional ByVal pdtTokenFromDate As Date = #1/1/1900# _
                                         , Optional ByVal pdtTokenToDate As Date = #1/1/1900# _
                                         , Optional ByVal piTokenStatus As String = "") As DataSet
        Dim lsSql As String
        Dim lods As DataSet
        Try
            ' dbo.GetCaseType is a database function called once per proposal row. The query has
            ' no Order By, so rows come back in whatever order the server returns them.
            lsSql = "Select CASE BP.BCPNO  WHEN '' THEN BP.TempNo  ELSE BP.BCPNO END  AS FileNo," & _
                " AutoDCRRunKey, dbo.GetCaseType(BP.ProposalId) as CaseType, BPS.AutoScrutinyStatus, BPS.AutoScrutinyDate," & _
                " BPS.AutoScrutinyRemarks, ArchitectTypeName, ScrutinyStartDate , ScrutinyEndDate, TA.ScrutinyRemarks, " & _
                " TA.AttachmentId, Isnull(Replace(CONVERT(NVARCHAR, TA.TokenDate,102),'.','') + '-' + CAST(TA.TokenNo as varchar),'-') as TokenNo, BP.InwardDate " & _
                " From B_TokenAssignment TA " & _
                "Inner Join BP_Proposal_Status BPS On BPS.ProposalId=TA.ProposalId " & _
                " Inner Join ELLANO_TemplateProposals BP On BP.ProposalId=TA.ProposalId" & _
                " Where 1=1 "

            If Trim(piTokenStatus) <> "" Then
                lsSql = lsSql & " And TokenStatus IN (" & GetSqlInList(piTokenStatus) & ")"
            End If
            If Len(Trim(pdtTokenFromDate)) = 0 Then
                pdtTokenFromDate = #1/1/1900#
            End If
            If Len(Trim(pdtTokenToDate)) = 0 Then
                pdtTokenToDate = Now
            End If
            ' An omitted end date therefore covers tokens up to the moment of the call.
            If pdtTokenToDate = #1/1/1900# Then
                pdtTokenToDate = Now
            End If
            ' Appends the TokenDate range condition built by mdlFunctions.GetDateRangeFilteration,
            ' joined with AND and using BETWEEN.
            lsSql = lsSql & mdlFunctions.GetDateRangeFilteration(pdtTokenFromDate, pdtTokenToDate, "TokenDate", " AND ", " BETWEEN ")
            lods = clsDataAccessFunctions.GetData(lsSql, , , "TCDataSource")
            Return lods
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_TokenAssignment", "GetTokenProposalList", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds a comma-separated list so that only integers reach the SQL. Each item is trimmed
    ''' and loses one pair of surrounding single quotes. It must then parse as a Long with an
    ''' optional sign, and is written back in canonical form, quoted again if it was quoted. For
    ''' example "1, '02' ,+3" becomes "1,'2',3".
    ''' </summary>
    Private Shared Function GetSqlInList(ByVal psList As String) As String
        Dim lsItems As New System.Collections.Generic.List(Of String)
        For Each lsPart As String In psList.Split(","c)
            Dim lsItem As String = lsPart.Trim()
            Dim lbQuoted As Boolean = lsItem.Length >= 2 AndAlso lsItem.StartsWith("'") AndAlso lsItem.EndsWith("'")
            If lbQuoted Then
                lsItem = lsItem.Substring(1, lsItem.Length - 2).Trim()
            End If
            Dim llValue As Long
            ' Any item that fails to parse throws ArgumentException: an empty list, an empty item
            ' as in "1,,2", text, or a value outside the Long range.
            If Not Long.TryParse(lsItem, System.Globalization.NumberStyles.AllowLeadingSign, System.Globalization.CultureInfo.InvariantCulture, llValue) Then
                Throw New ArgumentException("Invalid list value: " & lsPart)
            End If
            If lbQuoted Then
                lsItems.Add("'" & llValue.ToString(System.Globalization.CultureInfo.InvariantCulture) & "'")
            Else
                lsItems.Add(llValue.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End If
        Next
        Return String.Join(",", lsItems)
    End Function

    ''' <summary>
    ''' Accepts only word characters, whitespace, dots, commas and square brackets, and returns the
    ''' text unchanged. "TokenDate, TokenNo" passes, while anything with a semicolon, quote, dash or
    ''' parenthesis throws ArgumentException. An empty string would match, but callers invoke this
    ''' only for non-empty sort text.
    ''' </summary>
    Private Shared Function GetSqlOrderBy(ByVal psSortBy As String) As String
        If Not System.Text.RegularExpressions.Regex.IsMatch(psSortBy, "^[\w\s\.,\[\]]*$") Then
            Throw New ArgumentException("Invalid sort expression: " & psSortBy)
        End If
        Return psSortBy
    End Function

End Class
