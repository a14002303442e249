' Shared helpers for building SQL text. One quotes a comma-separated list for an IN clause. One
' issues per-table sequence numbers from the ClassIdentity table. One builds a date-range
' condition whose syntax depends on the data source type. GetNextID reads the stored counter and
' writes the new value back, so each call returns one more than the last, or 1 for a table with no
' row yet.
Imports System.Data
Imports System.Reflection

Imports RALNETEC.DataAccess

Module mdlFunctions
    ''' <summary>
    ''' Connection name passed to the clsDataAccessFunctions calls that use the "TCDataSource"
    ''' source.
    ''' </summary>
    Public Const TCDataSource As String = "TCDataSource"

    'This is a public string which can be used for CASTING any var to String
    'This is the String which will be return if there is any expection in the cast
    Public CastToSpace As String

    'Purpose : Get a comma sepated list
    Public Function GetComma(ByVal psInputString As String) As String
        ' Doubles each single quote and then wraps every comma-separated item in quotes. For
        ' example, " a,b'c " becomes "'a','b''c'". Spaces after commas are kept inside the items,
        ' and an empty input gives "''".
        psInputString = Trim(psInputString)
        psInputString = Replace(psInputString, "'", "''")
        Return "'" & Replace(psInputString, ",", "','") & "'"
    End Function

    'Purpose	: 	Get the next Max Id from the ClassIdentity table

    'Input	    :	
    '           1) psTableName - table Name
    '           2) psFieldName(Not Used) - Field Name

    'Output	    :	llngMaxId - Returns the next Id to be inserted into the database.
    Public Function GetNextID(ByVal psTableName As String, Optional ByVal psFieldName As String = "") As Long
        Dim lsSql As String
        Dim ltb_MaxCode As DataTable
        Dim llngMaxId As Long

        lsSql = "SELECT Id " _
              & " FROM ClassIdentity " _
              & " WHERE TableName = " & clsFunctions.GetQuote(psTableName, False)

        ' The lookup runs before the Try block, so an error here reaches the caller without being
        ' logged.
        ltb_MaxCode = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "DataSource", Nothing).Tables(0)

        Try

            If ltb_MaxCode.Rows.Count = 0 Then
                llngMaxId = 1

                ' First use for a table: stores Id 1 under a new ClsId one below the current
                ' minimum, or -1 when ClassIdentity is empty, because ISNULL turns the missing
                ' minimum into 0.
                lsSql = "DECLARE @aiMinCnt INT " & vbCrLf & _
                        " SET @aiMinCnt = (SELECT ISNULL(MIN(ClsId), 0) FROM ClassIdentity) " & vbCrLf & _
                        " SET @aiMinCnt = @aiMinCnt - 1 " & vbCrLf & _
                        " INSERT INTO ClassIdentity(ClsId, TableName, Id) VALUES(@aiMinCnt, " & clsFunctions.GetQuote(psTableName, False) & ", " & llngMaxId & ")"
                clsDataAccessFunctions.AddData(lsSql, "ClassIdentity", TCDataSource, Nothing)
            Else
                ' Returns the stored value plus one and writes that value back. For example, a
                ' stored 41 yields 42, and the row then holds 42.
                llngMaxId = CLng(ltb_MaxCode.Rows(0).Item(0) + 1)


                lsSql = "UPDATE ClassIdentity" & _
                        " SET Id = " & llngMaxId & _
                        " WHERE TableName = " & clsFunctions.GetQuote(psTableName, False)
                clsDataAccessFunctions.UpdateData(lsSql, TCDataSource, Nothing)
            End If

            Return llngMaxId

        Catch lerrException As Exception

            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORProposal", "GetNextId", lerrException.Message)
            Throw

        Finally

            ltb_MaxCode = Nothing

        End Try

    End Function
    ''' <summary>
    ''' Builds an extra WHERE condition, starting with psOperator, that spans the whole of the start
    ''' day through the end of the end day. It returns an empty string when both dates equal
    ''' 1/1/1900.
    ''' </summary>
    Public Function GetDateRangeFilteration(ByVal pdtStartDate As Date, ByVal pdtEndDate As Date, ByVal psDatabaseFieldName As String, Optional ByVal psOperator As String = " AND ", Optional ByVal psRangeOperator As String = " BETWEEN ") As String
        Dim lsWhere As String = ""
        Select Case UCase(clsDataAccessFunctions.GetDataSourceType())

            ' Oracle gets TO_DATE calls with an explicit format, while every other source type
            ' gets the quoted date strings directly.
            Case Is = "ORACLE"
                If pdtStartDate <> #1/1/1900# Or pdtEndDate <> #1/1/1900# Then
                    ' A start date equal to Nothing (Date.MinValue) is replaced by " 1-1-1900". An
                    ' end date equal to Nothing becomes the unquoted " Date(GetDate()) "
                    ' expression instead of a literal.
                    lsWhere = lsWhere & " " & psOperator & psDatabaseFieldName & " " & psRangeOperator & " TO_DATE(" & clsFunctions.GetQuote(IIf(pdtStartDate = Nothing, " 1-1-1900", pdtStartDate.ToString("MM-dd-yyyy 00:00:00"))) & ",'mm-dd-yyyy HH24:MI:SS') AND TO_DATE(" & IIf(pdtEndDate = Nothing, " Date(GetDate()) ", clsFunctions.GetQuote(pdtEndDate.ToString("MM-dd-yyyy 23:59:59"), False)) & ",'mm-dd-yyyy HH24:MI:SS')" & vbCrLf
                End If

            Case Else
                If pdtStartDate <> #1/1/1900# Or pdtEndDate <> #1/1/1900# Then
                    lsWhere = lsWhere & " " & psOperator & psDatabaseFieldName & " " & psRangeOperator & " " & clsFunctions.GetQuote(IIf(pdtStartDate = Nothing, " 1-1-1900", pdtStartDate.ToString("MM-dd-yyyy 00:00:00.000"))) & " AND " & IIf(pdtEndDate = Nothing, " Date(GetDate()) ", clsFunctions.GetQuote(pdtEndDate.ToString("MM-dd-yyyy 23:59:59.000"), False)) & vbCrLf
                End If
        End Select

        Return lsWhere
    End Function
End Module
