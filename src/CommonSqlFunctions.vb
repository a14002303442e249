Imports RALNETEC.DataAccess

''' <summary>
''' Helpers that build SQL text by joining the given values and run it through
''' clsDataAccessFunctions, using GetData for reads and UpdateData for writes. Most methods catch
''' errors, log them with clsFunctions.ErrorLog and return Nothing, False or an empty string instead
''' of throwing, so callers must check the return value.
''' </summary>
Public Class CommonSqlFunctions

    ''' <summary>
    ''' Reads the rows of a view whose key column equals piID, optionally narrowed by an extra
    ''' condition. On any error it logs the message and returns Nothing.
    ''' </summary>
    Public Function GetCommonSql(ByVal piID As Long, ByVal psColumnName As String, ByVal psViewName As String, Optional ByVal msQuery As String = "", Optional ByVal psDataSource As String = "DataSource") As DataTable
        Dim lsQuery As String
        Dim dtData As DataTable

        Try
            ' Example: piID 5, psColumnName "ProposalID", psViewName "vwX" and msQuery "Status=1"
            ' give " Select * From vwX Where ProposalID=5 And Status=1".
            lsQuery = " Select * From " & psViewName & " Where " & psColumnName & "=" & piID

            ' Trim makes a blank or all-space condition count as empty, so no dangling " And " is
            ' added.
            If Trim(msQuery) <> "" Then
                lsQuery = lsQuery & " And " & msQuery
            End If
            ' Only the first table of the returned DataSet is used, and psDataSource picks the
            ' connection, "DataSource" by default.
            dtData = clsDataAccessFunctions.GetData(lsQuery, , , psDataSource).Tables(0)
            Return dtData
        Catch exp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "CommonFunctions", "GetCommonSql", exp.Message)
        Finally
            ' The returned reference is already captured when this runs, so clearing the local
            ' does not change what the caller gets.
            dtData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs a stored procedure as a command with no result set and reports only success (True) or a
    ''' logged failure (False).
    ''' </summary>
    Public Function GetCommonSqlforStoreProcedure(ByVal psStoreProcedureName As String, Optional ByVal msParameter As String = "") As Boolean
        Dim sqlQuery As String
        Try
            ' msParameter is appended as raw text after one space, so the caller must supply it
            ' already in EXEC argument syntax, for example "1,'A'".
            sqlQuery = "EXEC " & psStoreProcedureName


            If Trim(msParameter) <> "" Then
                sqlQuery = sqlQuery & " " & msParameter
            End If

            clsDataAccessFunctions.UpdateData(sqlQuery)
            Return True
        Catch exp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "CommonSqlFunctions", "GetCommonSqlforStoreProcedure", exp.Message)
            Return False
        Finally
            sqlQuery = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same command building as GetCommonSqlforStoreProcedure, but it reads the result and returns
    ''' the first table.
    ''' </summary>
    Public Function ExecuteStoreProcedure(ByVal psStoreProcedureName As String, Optional ByVal msParameter As String = "") As DataTable
        Dim sqlQuery As String
        Try
            sqlQuery = "EXEC " & psStoreProcedureName


            If Trim(msParameter) <> "" Then
                sqlQuery = sqlQuery & " " & msParameter
            End If

            Dim dsResult As DataSet = clsDataAccessFunctions.GetData(sqlQuery)
            ' If the procedure returns no tables, or an error is caught, control falls off the end
            ' and the function returns Nothing.
            If dsResult IsNot Nothing AndAlso dsResult.Tables.Count > 0 Then
                Return dsResult.Tables(0)
            End If

        Catch exp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "CommonSqlFunctions", "GetCommonSqlforStoreProcedure", exp.Message)
        Finally
            sqlQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Like GetCommonSql, but psSelectQuery sets the column list in place of "*", and it always
    ''' uses the default data source of GetData.
    ''' </summary>
    Public Function GetSelectCommonSql(ByVal piID As Long, ByVal psSelectQuery As String, ByVal psColumnName As String, _
                                           ByVal psViewName As String, Optional ByVal msQuery As String = "") As DataTable
        Dim lsQuery As String
        Dim dtData As DataTable

        Try
            ' Example: psSelectQuery "Name, Code" gives " Select Name, Code From <view> Where
            ' <column>=<id>".
            lsQuery = " Select " & psSelectQuery & " From " & psViewName & " Where " & psColumnName & "=" & piID
            If Trim(msQuery) <> "" Then
                lsQuery = lsQuery & " And " & msQuery
            End If

            dtData = clsDataAccessFunctions.GetData(lsQuery).Tables(0)
            Return dtData
        Catch exp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "CommonFunctions", "GetCommonSql", exp.Message)
        Finally
            dtData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Records one calling-history entry through the Make_BP_CallingHistory procedure on the
    ''' "TCDataSource" connection. It returns True only if UpdateData finished without an exception.
    ''' </summary>
    Public Function Make_BP_CallingHistory(ByVal plProposalID As Long, ByVal plProposalStatus As Integer, ByVal plCalledFromDesignID As Integer, _
                               ByVal plCalledFromPostID As Integer, ByVal plDesignationID As Integer, ByVal plPostID As Integer, ByVal plIsCalled As Integer, _
                               ByVal pdCallingDate As Date) As Boolean
        Dim lsQuery As New Text.StringBuilder
        Dim lbIsSaved As Boolean = False
        Try
            ' The argument order here must match the procedure's parameter order. For inputs
            ' 10,2,3,4,5,6,1 the text starts " EXEC Make_BP_CallingHistory 10,2,3,4,5,6,1," and
            ' the formatted date follows.
            lsQuery.Append(" EXEC Make_BP_CallingHistory ").Append(plProposalID).Append(",").Append(plProposalStatus).Append(",").Append(plCalledFromDesignID)
            lsQuery.Append(",").Append(plCalledFromPostID).Append(",").Append(plDesignationID).Append(",").Append(plPostID)
            ' The date is the only argument that is not a number, so it goes through
            ' clsFunctions.GetQuote and is not appended directly.
            lsQuery.Append(",").Append(plIsCalled).Append(",").Append(clsFunctions.GetQuote(pdCallingDate, False))
            clsDataAccessFunctions.UpdateData(lsQuery.ToString, "TCDataSource")
            lbIsSaved = True
        Catch exp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "CommonSqlFunctions", "Make_BP_CallingHistory", exp.Message)
        End Try
        Return lbIsSaved
    End Function
    ''' <summary>
    ''' Returns the first table from SP_WorkflowTemplateDetails for the organisation, document,
    ''' department, send flag and ORRGC values, passed in that order. It has no Catch block, so
    ''' database errors reach the caller.
    ''' </summary>
    Public Function GetWorkFlowTemplateDetails(ByVal iOrgID As Long, ByVal iDocID As Integer, ByVal iDeptID As Integer, ByVal enSendProposal As Integer, ByVal ORRGC As Integer) As DataTable
        Dim cmd As New Text.StringBuilder
        Dim dt As New DataTable
        Try
            cmd.Append(" EXEC SP_WorkflowTemplateDetails ").Append(iOrgID).Append(",").Append(iDocID).Append(",").Append(iDeptID).Append(",").Append(enSendProposal).Append(",").Append(ORRGC)
            dt = clsDataAccessFunctions.GetData(cmd.ToString).Tables(0)
            Return dt
        Finally
            If dt IsNot Nothing Then dt.Dispose()
            cmd = Nothing

        End Try
    End Function
    ''' <summary>
    ''' Works in two steps. SP_GetFlowTemplateID on "TCDataSource" yields a relation id, which then
    ''' goes to SP_WorkflowDesignationID. The function returns the DesignationID of the first row,
    ''' or "" when there are no rows or an error is caught.
    ''' </summary>
    Public Function GetDesignationID(ByVal iProposalID As Long, ByVal iDeptID As Integer, ByVal enSendProposal As Integer, ByVal iFlowType As Integer, ByVal IsType As Integer) As String
        Dim cmd As New Text.StringBuilder
        Dim dt As New DataTable
        Dim OrgDocDeptRltnID As Integer = 0
        Dim lsSQL As String
        Dim lsDesignationID As String = ""
        Dim dsOrgDocDeptID As New DataSet
        ' The arguments go in the order proposal, IsType, iFlowType, department, which differs
        ' from the order of this method's parameters.
        lsSQL = "EXEC SP_GetFlowTemplateID " & iProposalID & "," & IsType & "," & iFlowType & "," & iDeptID & ""
        ' This lookup is outside the Try block, so its exceptions are not logged here and go to
        ' the caller.
        dsOrgDocDeptID = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource")
        If dsOrgDocDeptID IsNot Nothing AndAlso dsOrgDocDeptID.Tables(0) IsNot Nothing AndAlso dsOrgDocDeptID.Tables(0).Rows.Count > 0 Then
            ' The first column of the first row becomes the relation id. When there are no rows it
            ' stays 0 and is still passed to the second procedure.
            OrgDocDeptRltnID = dsOrgDocDeptID.Tables(0).Rows(0).Item(0)
        End If
        Try
            cmd.Append(" EXEC SP_WorkflowDesignationID ").Append(iProposalID).Append(",").Append(enSendProposal).Append(",").Append(OrgDocDeptRltnID)
            dt = clsDataAccessFunctions.GetData(cmd.ToString).Tables(0)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                ' The first matching row wins, and the value is converted implicitly to String.
                lsDesignationID = dt.Rows(0).Item("DesignationID")
            End If
        Catch exp As Exception
            lsDesignationID = ""
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "CommonSqlFunctions", "GetDesignationIDs", exp.Message)
        Finally
            cmd = Nothing
        End Try
        Return lsDesignationID
    End Function
    ''' <summary>
    ''' Calls the same SP_WorkflowDesignationID procedure as GetDesignationID, but with five
    ''' caller-given arguments in place of three. It returns the first row's DesignationID, or ""
    ''' when there are no rows or an error occurs.
    ''' </summary>
    Public Function GetDesignationIDs(ByVal iOrgID As Long, ByVal iDocID As Integer, ByVal iDeptID As Integer, ByVal enSendProposal As Integer, ByVal ORRGC As Integer) As String
        Dim cmd As New Text.StringBuilder
        Dim dt As New DataTable
        Dim lsDesignationID As String = ""
        Try
            cmd.Append(" EXEC SP_WorkflowDesignationID ").Append(iOrgID).Append(",").Append(iDocID).Append(",").Append(iDeptID).Append(",").Append(enSendProposal).Append(",").Append(ORRGC)
            dt = clsDataAccessFunctions.GetData(cmd.ToString).Tables(0)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                lsDesignationID = dt.Rows(0).Item("DesignationID")
            End If
        Catch exp As Exception
            lsDesignationID = ""
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "CommonSqlFunctions", "GetDesignationIDs", exp.Message)
        Finally
            cmd = Nothing
        End Try
        Return lsDesignationID
    End Function
    ''' <summary>
    ''' Sets LocationFlag on every Record$Location row with the given LocationID. It returns True
    ''' even when no row matches, because only an exception makes it return False.
    ''' </summary>
    Public Function UpdateLocationFlag(ByVal LocationFlag As Long, ByVal LocationID As Long) As Boolean
        Dim lsourceimpSQL As String
        Dim dsData As New DataSet
        Try
            lsourceimpSQL = " UPDATE Record$Location SET " & _
            " LocationFlag=" & LocationFlag & _
            " WHERE LocationID =  " & LocationID
            clsDataAccessFunctions.UpdateData(lsourceimpSQL)
            Return True
        Catch exp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "CommonSqlFunctions", "UpdateLocationFlag", exp.Message)
            Return False
        Finally
            lsourceimpSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as UpdateLocationFlag, but it writes the category column instead.
    ''' </summary>
    Public Function UpdatemandalLoc(ByVal category As Long, ByVal LocationID As Long) As Boolean
        Dim lsourceimpSQL As String
        Dim dsData As New DataSet
        Try
            lsourceimpSQL = " UPDATE Record$Location SET " & _
            " category=" & category & _
            " WHERE LocationID =  " & LocationID
            clsDataAccessFunctions.UpdateData(lsourceimpSQL)
            Return True
        Catch exp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "CommonSqlFunctions", "UpdatemandalLoc", exp.Message)
            Return False
        Finally
            lsourceimpSQL = Nothing
        End Try
    End Function
End Class
