Imports RALNETEC.DataAccess

''' <summary>
''' Holds one BP_TDROwnerDetails row in its properties and reads or writes that table on the
''' TCDataSource connection. Queries are built as SQL text: text values are quote-escaped, and
''' caller-supplied sort columns and id lists pass through GetSortColumn and ToIdList first.
''' </summary>
Public Class BP_TDROwnerDetails

    Private mlOwnerGroupID As Long
    Private mlProposalID As Long
    Private msOwnerNames As String
    Private msOwnerAddress As String
    Private mdTotalArea As Double
    Private mlParentID As Long
    Private msDCRNO As String
    Private mdTransferArea As Double
    Private miApplicationType As Short
    Private miDRCType As Short
    Private miDRCZone As Integer
    Private miFirmId As Integer

    Private msDataBaseName As String = clsFunctions.GetDatabaseName("DataSource")
    Private msTCDataBaseName As String = clsFunctions.GetDatabaseName("TCDataSource")

    Public Property OwnerGroupID() As Long
        Get
            Return mlOwnerGroupID
        End Get
        Set(ByVal value As Long)
            mlOwnerGroupID = value
        End Set
    End Property

    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal value As Long)
            mlProposalID = value
        End Set
    End Property

    Public Property OwnerNames() As String
        Get
            Return msOwnerNames
        End Get
        Set(ByVal value As String)
            msOwnerNames = value
        End Set
    End Property

    Public Property Owneraddress() As String
        Get
            Return msOwnerAddress
        End Get
        Set(ByVal value As String)
            msOwnerAddress = value
        End Set
    End Property

    Public Property TotalArea() As Double
        Get
            Return mdTotalArea
        End Get
        Set(ByVal value As Double)
            mdTotalArea = value
        End Set
    End Property

    Public Property ParentID() As Long
        Get
            Return mlParentID
        End Get
        Set(ByVal value As Long)
            mlParentID = value
        End Set
    End Property

    Public Property DCRNo() As String
        Get
            Return msDCRNO
        End Get
        Set(ByVal value As String)
            msDCRNO = value
        End Set
    End Property

    Public Property TransferArea() As Double
        Get
            Return mdTransferArea
        End Get
        Set(ByVal value As Double)
            mdTransferArea = value
        End Set
    End Property

    Public Property ApplicationType() As Short
        Get
            Return miApplicationType
        End Get
        Set(ByVal value As Short)
            miApplicationType = value
        End Set
    End Property

    Public Property DRCType() As Short
        Get
            Return miDRCType
        End Get
        Set(ByVal value As Short)
            miDRCType = value
        End Set
    End Property

    Public Property DRCZone() As Integer
        Get
            Return miDRCZone
        End Get
        Set(ByVal value As Integer)
            miDRCZone = value
        End Set
    End Property

    Public Property FirmId() As Integer
        Get
            Return miFirmId
        End Get
        Set(ByVal value As Integer)
            miFirmId = value
        End Set
    End Property

    ''' <summary>
    ''' Returns owner rows, optionally narrowed by a DCR number prefix, application type, DRC type
    ''' and whether ParentID is zero. A value of -1 or an empty string skips a filter. Setting both
    ''' ParentID flags adds both conditions, which no row can satisfy.
    ''' </summary>
    Public Function GetAllDCRNORecords(ByVal psDCRNO As String, Optional ByVal piApplicationType As Short = -1, _
                        Optional ByVal pbWithParentIDZero As Boolean = False, Optional ByVal pbWithParentIDNotZero As Boolean = False, _
                        Optional ByVal psSortBy As String = "", Optional ByVal pbSortAscending As Boolean = False, Optional ByVal piDRCType As Short = -1) As DataTable
        Try
            Dim lsSQL As String
            lsSQL = " Select * From BP_TDROwnerDetails where 1=1 "
            If psDCRNO <> "" Then
                ' The number is trimmed and its single quotes are doubled before it becomes a LIKE
                ' prefix, so "AB'1 " turns into DCRNO LIKE 'AB''1%'.
                lsSQL = lsSQL & " And DCRNO LIKE '" & psDCRNO.Trim.Replace("'", "''") & "%'"
            End If
            If piApplicationType <> -1 Then
                lsSQL = lsSQL & " And ApplicationType = " & piApplicationType
            End If
            If piDRCType <> -1 Then
                lsSQL = lsSQL & " And DRCType = " & piDRCType
            End If
            If pbWithParentIDZero Then
                lsSQL = lsSQL & " And ParentID = 0 "
            End If
            If pbWithParentIDNotZero Then
                lsSQL = lsSQL & " And ParentID <> 0 "
            End If
            ' With no sort given, rows come in descending OwnerGroupID order. A given sort is
            ' validated and gets DESC unless pbSortAscending is True. DESC then applies only to
            ' the last listed column, so "DCRNo, OwnerGroupID" still sorts DCRNo ascending.
            If psSortBy <> "" Then
                lsSQL &= " Order By " & GetSortColumn(psSortBy)
                If Not pbSortAscending Then
                    lsSQL &= " DESC "
                End If
            Else
                lsSQL &= "  Order By  OwnerGroupID  DESC "

            End If
            Return clsDataAccessFunctions.GetData(lsSQL.ToString(), "", Nothing, "TCDataSource", Nothing).Tables(0)

        Catch ex As Exception
            ' Errors are logged and not rethrown, so the function ends without a Return and the
            ' caller receives Nothing instead of a table.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_TDROwnerDetails", "GetAllDCRNORecords", ex.Message)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Lists owner rows with display columns added: a transfer number from the database function
    ''' GetTDRTransferNo, text names for DRCType and ApplicationType, a BalanceArea, and the firm
    ''' name from a left join. Rows without a matching firm still appear, with '-' as the name.
    ''' </summary>
    Public Function GetDRCNORecords(Optional ByVal psFirmId As String = "", Optional ByVal psSortBy As String = "", Optional ByVal pbSortAscending As Boolean = False) As DataTable
        Try
            Dim lsSQL As String
            ' BalanceArea is TotalArea minus TransferArea for application type 1 and 0 for type 2.
            ' For any other type it is NULL, because that CASE has no ELSE. A type 1 row with
            ' TotalArea 500 and TransferArea 120 gets 380.
            lsSQL = "Select OwnerGroupID, ProposalID,OwnerNames,OwnerAddress, TotalArea, ParentID, DCRNo, TransferArea, ApplicationType, DRCType, OD.FirmId, " & _
                    "DBO.GetTDRTransferNo(ProposalId, DCRNO, DRCTYPE) as TransferNo, " & _
                    "CASE DRCTYPE WHEN 1 THEN 'Reservation'	" & _
                    "WHEN 2 THEN 'Road'	" & _
                    "WHEN 3 THEN 'BuiltUp' 	" & _
                    "ELSE '-' 	" & _
                    "END AS DRCTypeName, " & _
                    "CASE ApplicationType WHEN 1 THEN 'Transfer'	" & _
                    "WHEN 2 THEN 'Utilization'	" & _
                    "ELSE '-' 	" & _
                    "END AS ApplicationTypeName, " & _
                    "CASE ApplicationType WHEN 1 THEN TotalArea -TransferArea	" & _
                    "WHEN 2 THEN 0	" & _
                    "END AS BalanceArea, Isnull(FirmName,'-') as FirmName From BP_TDROwnerDetails OD Left Outer Join B_FirmDetails FD On FD.FirmId=OD.FirmId Where 1=1 "

            If Trim(psFirmId) <> "" Then
                ' The firm list is rebuilt by ToIdList, so "3, 7" becomes IN (3,7). A non-numeric
                ' entry raises an error, which the catch below logs.
                lsSQL &= " And  OD.FirmId IN (" & ToIdList(psFirmId) & ")"
            End If
            If psSortBy <> "" Then
                lsSQL &= " Order By " & GetSortColumn(psSortBy)
                If Not pbSortAscending Then
                    lsSQL &= " DESC "
                End If
            Else
                lsSQL &= "  Order by DCRNO, DRCTYPE, OwnerGroupID ASC "
            End If
            Return clsDataAccessFunctions.GetData(lsSQL.ToString(), "", Nothing, "TCDataSource", Nothing).Tables(0)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_TDROwnerDetails", "GetDRCNORecords", ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Loads a single row into this object's properties instead of returning it. A value of -1 in
    ''' either argument drops that filter, and when several rows match, only the first row the
    ''' database returns is used.
    ''' </summary>
    Public Function GetTDROwnerDetails(ByVal plOwnerGroupID As Long, Optional ByVal plProposalID As Long = -1)
        Dim lyDataTable As DataTable
        Try
            Dim lsSQL As String

            lsSQL = " Select * From BP_TDROwnerDetails where 1=1 "

            If plOwnerGroupID <> -1 Then
                lsSQL = lsSQL & " And OwnerGroupID = " & plOwnerGroupID
            End If

            If plProposalID <> -1 Then
                lsSQL = lsSQL & " And ProposalID = " & plProposalID
            End If

            lyDataTable = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)

            If lyDataTable.Rows.Count > 0 Then
                Initialize_Data(lyDataTable.Rows(0))
            Else
                ' With no match, only OwnerGroupID is reset to 0 and the other properties keep
                ' their earlier values, so callers check OwnerGroupID to learn whether a row was
                ' found.
                Me.OwnerGroupID = 0
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_TDROwnerDetails", "GetTDROwnerDetails", ex.Message)
        Finally
            lyDataTable = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns every owner row for one proposal without loading any properties; on error the
    ''' failure is logged and Nothing is returned.
    ''' </summary>
    Public Function GetTDRDetailByProposalId(ByVal plProposalID As Long) As DataTable
        Dim lyDataTable As DataTable
        Try
            Dim lsSQL As String

            lsSQL = " Select * From BP_TDROwnerDetails where "
            lsSQL = lsSQL & " ProposalID = " & plProposalID

            lyDataTable = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return lyDataTable
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_TDROwnerDetails", "GetTDROwnerDetails", ex.Message)
        Finally
            lyDataTable = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies a row's columns into the properties by implicit conversion. A DBNull in any of these
    ''' columns cannot be converted and throws; in GetTDROwnerDetails that exception is caught and
    ''' logged, and the properties assigned before that column keep their new values.
    ''' </summary>
    Friend Sub Initialize_Data(ByVal pyDataRow As DataRow)
        OwnerGroupID = pyDataRow("OwnerGroupID")
        ProposalID = pyDataRow("ProposalID")
        OwnerNames = pyDataRow("OwnerNames")
        Owneraddress = pyDataRow("Owneraddress")
        TotalArea = pyDataRow("TotalArea")
        ParentID = pyDataRow("ParentID")
        TransferArea = pyDataRow("TransferArea")
        DCRNo = pyDataRow("DCRNo")
        ApplicationType = pyDataRow("ApplicationType")
        DRCType = pyDataRow("DRCType")
        DRCZone = pyDataRow("DRCZone")
        FirmId = pyDataRow("FirmId")
    End Sub

    ''' <summary>
    ''' Inserts the current property values as a new row inside its own transaction. OwnerGroupID is
    ''' not inserted; it takes the value AddData returns, which is also the function's result. Any
    ''' failure rolls back and returns 0.
    ''' </summary>
    Public Function Create()
        Dim lblnXActControl As Boolean
        Dim lsSQL As String

        Try

            lblnXActControl = clsDataAccessFunctions.BeginTrans("TCDataSource")

            lsSQL = "INSERT INTO BP_TDROwnerDetails(ProposalID,OwnerNames,OwnerAddress,TotalArea, "
            lsSQL = lsSQL & " ParentID,TransferArea, DCRNO, ApplicationType,DRCType, DRCZone, FirmId )" & vbCrLf & "VALUES("
            lsSQL = lsSQL & mlProposalID & "," & clsFunctions.GetQuote(msOwnerNames, False) & "," & clsFunctions.GetQuote(msOwnerAddress, False) & "," & mdTotalArea & ","
            lsSQL = lsSQL & mlParentID & "," & mdTransferArea & "," & clsFunctions.GetQuote(msDCRNO, False) & "," & miApplicationType & "," & miDRCType & "," & miDRCZone & "," & miFirmId & " ) " & vbCrLf

            OwnerGroupID = clsDataAccessFunctions.AddData(lsSQL, "BP_TDROwnerDetails", "TCDataSource", Nothing)

            clsDataAccessFunctions.CommitTrans(True, "TCDataSource")

            Return OwnerGroupID

        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(True, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_TDROwnerDetails", "Create", ex.Message)
            Return 0
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Writes every property except ProposalID back to the row whose OwnerGroupID matches, in its
    ''' own transaction. If OwnerGroupID matches nothing, the UPDATE affects no rows. Failures are
    ''' rolled back and logged without being rethrown.
    ''' </summary>
    Public Function Update()
        Dim lblnXActControl As Boolean
        Dim lsSQL As String

        Try

            lblnXActControl = clsDataAccessFunctions.BeginTrans("TCDataSource")

            lsSQL = "UPDATE BP_TDROwnerDetails SET "
            lsSQL = lsSQL & " OwnerNames = " & clsFunctions.GetQuote(msOwnerNames, False) & "," & vbCrLf & " OwnerAddress = " & clsFunctions.GetQuote(msOwnerAddress, False) & _
                            "," & vbCrLf & " TotalArea = " & mdTotalArea & _
                            "," & vbCrLf & " ParentID = " & mlParentID & _
                            "," & vbCrLf & " DCRNo = " & clsFunctions.GetQuote(msDCRNO, False) & _
                            "," & vbCrLf & " TransferArea = " & mdTransferArea & _
                            "," & vbCrLf & " ApplicationType = " & miApplicationType & _
                            "," & vbCrLf & " DRCType = " & miDRCType & _
                            "," & vbCrLf & " FirmId = " & miFirmId & _
                            "," & vbCrLf & " DRCZone = " & miDRCZone

            lsSQL = lsSQL & " WHERE OwnerGroupID = " & mlOwnerGroupID & ""

            clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(True, "TCDataSource")

        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(True, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_TDRSurveyReport", "Update", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Assigns one firm to a set of owner groups across three tables in a single transaction. It
    ''' updates the owner rows, then the transaction-summary rows whose TrNo equals those group ids,
    ''' and, when any of those summary rows is a baseline, the proposals they point to.
    ''' </summary>
    Public Function UpdateFirmId(ByVal piFirmId As Integer, ByVal psOwnerGrpId As String)
        Dim lblnXActControl As Boolean
        Dim lsSQL As String
        Dim loDs As DataSet
        Dim liTotalRows As Integer

        Try

            lblnXActControl = clsDataAccessFunctions.BeginTrans("TCDataSource")

            ' Normalising first means the next statement gets a plain numeric list such as "12,7".
            ' A malformed list throws here, and the whole transaction is rolled back.
            psOwnerGrpId = ToIdList(psOwnerGrpId)

            lsSQL = "UPDATE BP_TDROwnerDetails SET FirmId = " & piFirmId
            lsSQL = lsSQL & " WHERE OwnerGroupID IN ( " & psOwnerGrpId & " )"
            clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource", Nothing)

            lsSQL = "UPDATE TDR_TransactionSummary SET FirmId = " & piFirmId
            ' TrNo is compared as text, so a single id is quoted, while a list is passed through
            ' GetComma first. The value GetComma returns replaces psOwnerGrpId and is also used by
            ' the two queries below.
            If InStr(1, psOwnerGrpId, ",") > 0 Then
                psOwnerGrpId = GetComma(psOwnerGrpId)
                lsSQL = lsSQL & " Where TrNo In (" & psOwnerGrpId & ")"
            Else
                lsSQL = lsSQL & " Where TrNo ='" & Replace(psOwnerGrpId, "'", "''") & "'"
            End If
            clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource", Nothing)

            ' The count decides whether the proposal update is needed; with no baseline rows, the
            ' DeveloperName step is skipped.
            lsSQL = " Select Count(FirmId) as Total From  TDR_TransactionSummary Where TrNo IN (" & psOwnerGrpId & ") And IsBaseline=1 "
            loDs = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            liTotalRows = loDs.Tables(0).Rows(0)("Total")
            If liTotalRows > 0 Then
                ' DeveloperName receives the firm id as text, for every proposal linked to a
                ' baseline summary row of the given groups.
                lsSQL = "Update ELLANO_TemplateProposals Set DeveloperName='" & piFirmId & "' Where ProposalId IN (Select ProposalId From  TDR_TransactionSummary Where TrNo IN (" & psOwnerGrpId & ") And IsBaseline=1 ) "
                clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource", Nothing)
            End If

            clsDataAccessFunctions.CommitTrans(True, "TCDataSource")

        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(True, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_TDRSurveyReport", "UpdateFirmId", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accepts only word characters, dots, square brackets, whitespace and commas. "DCRNo ASC,
    ''' [OwnerGroupID]" passes, while an empty string or anything containing a quote, semicolon or
    ''' parenthesis raises ArgumentException.
    ''' </summary>
    Private Shared Function GetSortColumn(ByVal psSortBy As String) As String
        If Not System.Text.RegularExpressions.Regex.IsMatch(psSortBy, "^[\w\.\[\]\s,]+$") Then
            Throw New ArgumentException("Invalid sort column.")
        End If
        Return psSortBy
    End Function

    ''' <summary>
    ''' Each comma-separated part is trimmed and must parse as a Long, otherwise ArgumentException
    ''' is thrown. An empty part, as in "1,,2" or a trailing comma, also fails. "12, 007" comes back
    ''' as "12,7", written in invariant culture.
    ''' </summary>
    Private Shared Function ToIdList(ByVal psIds As String) As String
        Dim loIds As New System.Collections.Generic.List(Of String)
        For Each lsPart As String In psIds.Split(","c)
            Dim llId As Long
            If Not Long.TryParse(lsPart.Trim(), llId) Then
                Throw New ArgumentException("Invalid identifier list.")
            End If
            loIds.Add(llId.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", loIds)
    End Function

End Class
