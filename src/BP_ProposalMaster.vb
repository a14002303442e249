Option Strict Off
Option Explicit On
Imports System.Text
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

''' <summary>
''' Holds one BP_ProposalMaster row in memory. GetMyDetail copies a row into the fields through
''' Ini_ProposalMaster, and Save and Update write the fields back as SQL. Every method catches its
''' exceptions and logs them through ErrorLog instead of passing them on.
''' </summary>
Public Class BP_ProposalMaster
    ''' <summary>
    ''' The ID and ParentID properties take a Long but store it in these Integer fields, so an
    ''' assigned value must fit the Integer range or the setter throws an OverflowException.
    ''' </summary>
    Private mlID As Integer
    Private mlParentID As Integer
    Private msType, msDescription, msRemarks As String
    Private mdWidth As Double
    Private miSortId As Integer

    Public Property ID() As Long
        Get
            ID = mlID
        End Get
        Set(ByVal Value As Long)
            mlID = Value
        End Set
    End Property

    Public Property ParentID() As Long
        Get
            ParentID = mlParentID
        End Get
        Set(ByVal Value As Long)
            mlParentID = Value
        End Set
    End Property

    Public Property Type() As String
        Get
            Type = msType
        End Get
        Set(ByVal Value As String)
            msType = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Description = msDescription
        End Get
        Set(ByVal Value As String)
            msDescription = Value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Remarks = msRemarks
        End Get
        Set(ByVal Value As String)
            msRemarks = Value
        End Set
    End Property

    Public Property Width() As Double
        Get
            Return mdWidth
        End Get
        Set(ByVal Value As Double)
            mdWidth = Value
        End Set
    End Property

    Public Property SortId() As Integer
        Get
            Return miSortId
        End Get
        Set(ByVal Value As Integer)
            miSortId = Value
        End Set
    End Property


    ''' <summary>
    ''' Builds the filter piece by piece. A ParentID of zero or less, or a blank type or remarks,
    ''' leaves that condition out. For example, psType "abc" and plParentID 5 give "...WHERE 1=1 And
    ''' ParentID = 5 And Upper(Type) =" followed by the quoted value in upper case. Both sides are
    ''' upper-cased, so the match ignores case.
    ''' </summary>
    Public Function GetListOfProposalMaster(ByVal psType As String, Optional ByVal plParentID As Long = 0, Optional ByVal psRemarks As String = "") As DataSet
        Dim lsSql_G As String
        Dim lo_DataTable_G As DataTable
        Try
            ' WHERE 1=1 lets each optional condition below start with And, whether or not an
            ' earlier one was added.
            lsSql_G = "SELECT * from BP_ProposalMaster WHERE 1=1"

            If plParentID > 0 Then lsSql_G += " And ParentID = " & plParentID
            If Trim(psType) <> "" Then lsSql_G += " And  Upper(Type) = " & GetQuote(psType).ToUpper
            If Trim(psRemarks) <> "" Then lsSql_G += " And  Upper(Remarks) = " & GetQuote(psRemarks).ToUpper

            lsSql_G += " Order By SortID"
            Return GetData(lsSql_G, , , "TCDataSource")

        Catch ex As Exception
            ' The exception is only logged and the function ends without a Return, so the caller
            ' receives Nothing and must check for it.
            ErrorLog(System.DateTime.Today, "RALNETEC.BPAMS.FormTemplates", "BP_ProposalMaster", "GetListOfProposalMaster", ex.Message)
        Finally
            lo_DataTable_G = Nothing
        End Try
    End Function

    'Function to get the detail of the given ID with or without type
    Public Function GetMyDetail(ByVal plID As Integer, Optional ByVal psType As String = "")
        ' Loads the first matching row into this object's properties rather than returning data,
        ' so callers read ID, Type and the rest afterwards.
        Dim lsSql_G As String
        Dim lo_DataSet_G As DataSet
        Try
            lsSql_G = "SELECT ID, ParentID, Type, Description, Remarks, Width, SortId from BP_ProposalMaster WHERE 1=1"

            ' With plID zero or less no ID condition is added, so the first row by SortID is
            ' loaded, limited to the given type if one is passed.
            If plID > 0 Then lsSql_G += " And ID = " & plID
            If Trim(psType) <> "" Then lsSql_G += " And  Upper(Type) = " & GetQuote(psType).ToUpper

            lsSql_G += " Order By SortID"

            lo_DataSet_G = GetData(lsSql_G, , , "TCDataSource")
            ' When no row matches, the properties keep whatever values they held before the call.
            If lo_DataSet_G.Tables(0).Rows.Count > 0 Then Ini_ProposalMaster(lo_DataSet_G.Tables(0).Rows(0))
        Catch ex As Exception
            ErrorLog(System.DateTime.Today, "RALNETEC.BPAMS.FormTemplates", "BP_ProposalMaster", "GetMyDetail", ex.Message)
        Finally
            lo_DataSet_G = Nothing
        End Try
    End Function

    'Object Initialization
    Friend Sub Ini_ProposalMaster(ByVal pyDataRow As DataRow)
        ' Each column is converted with CLng, CStr, CDbl or CInt, and a DBNull in any of the seven
        ' columns makes its conversion throw. GetMyDetail catches and logs that, and the
        ' properties assigned before the failing column keep their new values.
        ID = CLng(pyDataRow.Item("ID"))
        ParentID = CLng(pyDataRow.Item("ParentID"))
        Type = CStr(pyDataRow.Item("Type"))
        Description = CStr(pyDataRow.Item("Description"))
        Remarks = CStr(pyDataRow.Item("Remarks"))
        Width = CDbl(pyDataRow.Item("Width"))
        SortId = CInt(pyDataRow.Item("SortId"))
    End Sub

    'Function to save the ProposalMaster Object
    Public Function Save()
        ' Inserts the current field values, including ID. It returns True on success or False
        ' after a logged failure, and exceptions never reach the caller.
        Dim lbReturn, lbTrans As Boolean
        Dim lsSql As String

        Try
            lbTrans = BeginTrans("DataSource")
            lsSql = "INSERT INTO BP_ProposalMaster(ID, ParentID, Type, Description, Remarks, Width, SortId "
            lsSql += ")" & vbCrLf & "VALUES("
            lsSql += mlID & "," & mlParentID & "," & GetQuote(msType) & "," & GetQuote(msDescription) & "," & GetQuote(msRemarks) & ","
            ' Width is formatted with the invariant culture so the decimal separator is always a
            ' point. 12.5 is written as 12.5, never as 12,5, which would add an extra value to the
            ' VALUES list.
            lsSql += mdWidth.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & miSortId
            lsSql += ")"

            ' mlID is replaced by AddData's result converted to Integer, so after Save the object
            ' carries whatever identifier AddData reports.
            mlID = CInt(AddData(lsSql, "BP_ProposalMaster", "TCDataSource"))

            lbReturn = True
            CommitTrans(lbReturn, "DataSource")
        Catch ex As Exception
            ' lbReturn is set to True only so it can be passed to RollBackTrans, then reset to
            ' False so the caller sees the failure.
            lbReturn = True
            RollBackTrans(lbReturn, "DataSource")
            ErrorLog(System.DateTime.Today, "RALNETEC.BPAMS", "BP_ProposalMaster", "Save", ex.Message)
            lbReturn = False
        Finally
        End Try
        Return lbReturn
    End Function


    'Function to Update the BP_ProposalMaster Object
    Public Function Update()
        Dim lbReturn, lbTrans As Boolean
        Dim lsSql As String

        Try
            lbTrans = BeginTrans("DataSource")
            lsSql = "UPDATE BP_ProposalMaster SET "
            ' Every column except ID is overwritten. All properties should therefore be filled,
            ' for example by GetMyDetail, before calling Update, or their default values are
            ' written.
            lsSql = lsSql & " ParentID = " & mlParentID & "," & vbCrLf & " Type = " & GetQuote(msType) & "," & vbCrLf & " Description = " & GetQuote(msDescription) & "," & vbCrLf & " Remarks = " & GetQuote(msRemarks) & "," & vbCrLf & " Width = " & mdWidth.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & vbCrLf & " SortId = " & miSortId

            ' The row is chosen by mlID, which must already hold the target ID. The function
            ' returns True when no exception occurs and False after a logged one.
            lsSql += " WHERE ID = " & mlID
            UpdateData(lsSql, "TCDataSource")

            lbReturn = True
            CommitTrans(lbReturn, "DataSource")
        Catch ex As Exception
            lbReturn = True
            RollBackTrans(lbReturn, "DataSource")
            ErrorLog(System.DateTime.Today, "RALNETEC.BPAMS", "BP_ProposalMaster", "Update", ex.Message)
            lbReturn = False
        Finally
        End Try
        Return lbReturn
    End Function

    'Function to delete the Proposal Master object
    Public Function Delete(ByVal iID As Integer)
        Dim lbReturn, lbTrans As Boolean
        Dim lsSql As String

        Try
            lbTrans = BeginTrans("DataSource")
            ' Deletes by the iID argument, not by this object's ID, so the instance's own fields
            ' are left untouched.
            lsSql = "DELETE BP_ProposalMaster WHERE ID = " & iID
            DeleteData(lsSql, "TCDataSource")

            lbReturn = True
            CommitTrans(lbReturn, "DataSource")
        Catch ex As Exception
            lbReturn = True
            RollBackTrans(lbReturn, "DataSource")
            ErrorLog(System.DateTime.Today, "RALNETEC.BPAMS", "BP_ProposalMaster", "Delete", ex.Message)
            lbReturn = False
        Finally
        End Try
        Return lbReturn
    End Function

    ''' <summary>
    ''' Returns True when no row has the same Description ignoring case. For example, "Alpha"
    ''' against a stored "ALPHA" finds a row and returns False. After a logged exception the
    ''' function returns the Boolean default, False.
    ''' </summary>
    Public Function CheckForUniqueName(ByVal StrValue As String) As Boolean
        Try
            Dim strSql As New StringBuilder
            Dim DsProposalMasterName As New DataSet
            strSql.Append("select Description from BP_ProposalMaster where upper(Description) = ").Append(GetQuote(UCase(StrValue)))
            DsProposalMasterName = GetData(strSql.ToString, , , "TCDataSource")
            If DsProposalMasterName.Tables(0).Rows.Count <= 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ErrorLog(System.DateTime.Today, "RALNETEC.BPAMS", "BP_ProposalMaster", "CheckForUniqueName", ex.Message)
        End Try
    End Function
End Class
