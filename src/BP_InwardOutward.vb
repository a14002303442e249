' Maps one row of the BP_InwardOutward table to an object and moves it to and from the database
' using SQL text built by concatenation. Save inserts a new row whose Version is one above the
' highest Version stored for the same proposal, type and category, then records the new ID. Update
' rewrites an existing row matched on ID and ProposalId. GetInwardOutwardDetail and GetDetailByID
' query rows and pass the first one to Ini_Process, which copies each selected column into the
' properties, so these readers change the object's own state rather than return a record.
' GetInwardOutwardList returns the matching rows as a DataTable and leaves the object untouched.
Option Strict On

Imports System.Text.RegularExpressions
Imports RALNETEC.DataAccess

 
''' <summary>
''' Holds no connection of its own: each method calls the shared clsDataAccessFunctions helpers and
''' names a data source for each call.
''' </summary>
Public Class BP_InwardOutward

#Region "Class Variables"
    Dim miId As Integer
    Dim miProposalId As Integer
    ''' <summary>
    ''' Backing field shared by NoType and NoTypeSWC, so setting either one changes both.
    ''' </summary>
    Dim miNoType As clsEnums.enInwardOutwardType
    Dim miCategory As clsEnums.enInwardOutwardCategory
    Dim msInwardOutwardNo As String
    Dim mdtInwardOutwardDate As Date
    Dim msRemarks As String
    ''' <summary>
    ''' Save ignores this value and computes the stored version itself, and Update never writes it,
    ''' so only Ini_Process gives it a meaning.
    ''' </summary>
    Dim miVersion As Integer
    Dim msFileNo As String
    Dim miIssuedBy As Integer
    Dim mfXCoordinate As Double
    Dim mfYCoordinate As Double
    Dim miIsDigiSigned As Short
    Dim msDocumentPath As String
    Dim miRefSourceID As Long
    ''' <summary>
    ''' Held as Integer although the MessageId property is Long, so every write goes through a
    ''' narrowing conversion.
    ''' </summary>
    Dim miMessageId As Integer
    Dim msIssuedByName As String
#End Region

#Region "Constructor / Destructor"
    Public Sub New()

    End Sub
#End Region

#Region "Properties"
    Public Property Id() As Integer
        Set(ByVal Value As Integer)
            miId = Value
        End Set
        Get
            Return miId
        End Get
    End Property

    Public Property ProposalId() As Integer
        Set(ByVal Value As Integer)
            miProposalId = Value
        End Set
        Get
            Return miProposalId
        End Get
    End Property

    Public Property NoType() As clsEnums.enInwardOutwardType
        Set(ByVal Value As clsEnums.enInwardOutwardType)
            miNoType = Value
        End Set
        Get
            Return miNoType
        End Get
    End Property
    ''' <summary>
    ''' Integer view of NoType. CType from Integer to an enum does not check the value, so any
    ''' integer is accepted and stored as is.
    ''' </summary>
    Public Property NoTypeSWC() As Integer
        Set(ByVal Value As Integer)
            miNoType = CType(Value, clsEnums.enInwardOutwardType)
        End Set
        Get
            Return CType(miNoType, Integer)
        End Get
    End Property

    Public Property Category() As clsEnums.enInwardOutwardCategory
        Set(ByVal Value As clsEnums.enInwardOutwardCategory)
            miCategory = Value
        End Set
        Get
            Return miCategory
        End Get
    End Property
    Public Property InwardOutwardNo() As String
        Set(ByVal Value As String)
            msInwardOutwardNo = Value
        End Set
        Get
            Return msInwardOutwardNo
        End Get
    End Property

    Public Property InwardOutwardDate() As Date
        Set(ByVal Value As Date)
            mdtInwardOutwardDate = Value
        End Set
        Get
            Return mdtInwardOutwardDate
        End Get
    End Property

    Public Property Remarks() As String
        Set(ByVal Value As String)
            msRemarks = Value
        End Set
        Get
            Return msRemarks
        End Get
    End Property
    Public Property Version() As Integer
        Set(ByVal Value As Integer)
            miVersion = Value
        End Set
        Get
            Return miVersion
        End Get
    End Property
    Public Property FileNo() As String
        Set(ByVal Value As String)
            msFileNo = Value
        End Set
        Get
            Return msFileNo
        End Get
    End Property
    Public Property IssuedBy() As Integer
        Set(ByVal Value As Integer)
            miIssuedBy = Value
        End Set
        Get
            Return miIssuedBy
        End Get
    End Property
    Public Property IssuedByName() As String
        Set(ByVal Value As String)
            msIssuedByName = Value
        End Set
        Get
            Return msIssuedByName
        End Get
    End Property
    Public Property XCoordinate() As Double
        Set(ByVal Value As Double)
            mfXCoordinate = Value
        End Set
        Get
            Return mfXCoordinate
        End Get
    End Property

    Public Property YCoordinate() As Double
        Set(ByVal Value As Double)
            mfYCoordinate = Value
        End Set
        Get
            Return mfYCoordinate
        End Get
    End Property

    Public Property IsDigiSigned() As Short
        Set(ByVal Value As Short)
            miIsDigiSigned = Value
        End Set
        Get
            Return miIsDigiSigned
        End Get
    End Property
    Public Property DocumentPath() As String
        Set(ByVal Value As String)
            msDocumentPath = Value
        End Set
        Get
            Return msDocumentPath
        End Get
    End Property

    Public Property RefSourceID() As Long
        Set(ByVal Value As Long)
            miRefSourceID = Value
        End Set
        Get
            Return miRefSourceID
        End Get
    End Property
     ''' <summary>
     ''' CInt narrows the Long. A value outside the Integer range raises OverflowException instead
     ''' of being truncated.
     ''' </summary>
     Public Property MessageId() As Long
        Set(ByVal Value As Long)
            miMessageId = CInt(Value)
        End Set
        Get
            Return miMessageId
        End Get
    End Property


#End Region

#Region "Public Functions/Methods"
    ''' <summary>
    ''' Version, the issuer name and the ID are all produced during the call. The caller fills in
    ''' only the other fields before calling.
    ''' </summary>
    Public Function Save() As Object
        Dim bTrans As Boolean
        Dim lsSql, lsLastVersion, lsIssuedBy As String
        Try
            bTrans = clsDataAccessFunctions.BeginTrans("DataSource")
            bTrans = clsDataAccessFunctions.BeginTrans("DataSource")

            ' IsNull turns "no earlier row" into 0, so the first row for a
            ' ProposalId/NoType/Category triple gets Version 1. For example, stored versions 1 and
            ' 2 give a maximum of 2, and the insert below writes Version 3.
            lsSql = "select IsNull(Max(Version),0) as Version from BP_InwardOutward where ProposalId=" & miProposalId & " And NoType=" & miNoType & " And Category=" & miCategory
            lsLastVersion = CStr(clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "DataSource", Nothing).Tables(0).Rows(0)("Version"))
            ' The name stored in IssuedByName comes from this Person lookup by miIssuedBy, not
            ' from the IssuedByName property, and the property is left unchanged.
            lsIssuedBy = CStr(clsDataAccessFunctions.GetValue("SELECT Name FROM Person WHERE PersonID=" & miIssuedBy, "DataSource", Nothing))

            lsSql = "INSERT INTO BP_InwardOutward(ProposalId, NoType, Category, InwardOutwardNo, InwardOutwardDate, Remarks, Version, FileNo, IssuedBy, XCoordinate, YCoordinate,IsDigiSigned, DocumentPath,RefSourceID, MessageId ,IssuedByName "
            lsSql &= ")" & vbNewLine & "VALUES ("
            lsSql &= miProposalId & "," & miNoType & "," & miCategory & "," & clsFunctions.GetQuote(msInwardOutwardNo, False) & ","
            lsSql &= clsFunctions.GetQuote(mdtInwardOutwardDate, False) & ", N" & clsFunctions.GetQuote(msRemarks, False) & "," & CStr(CDbl(lsLastVersion) + 1) & "," & clsFunctions.GetQuote(msFileNo, False) & "," & miIssuedBy & ","
            lsSql &= mfXCoordinate & "," & mfYCoordinate & "," & miIsDigiSigned & "," & clsFunctions.GetQuote(msDocumentPath, False) & "," & miRefSourceID & "," & miMessageId & "," & clsFunctions.GetQuote(lsIssuedBy, False) & ")"
            miId = CInt(clsDataAccessFunctions.AddData(lsSql, "BP_InwardOutward", "TCDataSource", Nothing))  ' to return the last/current/recent added ID
            clsDataAccessFunctions.CommitTrans(True, "DataSource")
        Catch ex As Exception
            ' Any failure rolls back, is logged and is rethrown, so the caller learns that nothing
            ' was stored.
            clsDataAccessFunctions.RollBackTrans(True, "DataSource")
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "BP_InwardOutward", "Save", ex.Message())
            Throw
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Writes every column except ProposalId, Version, FileNo, IssuedBy and IssuedByName, so those
    ''' keep the values set by Save. Id and ProposalId must already identify the row; if they do
    ''' not, the WHERE clause matches nothing.
    ''' </summary>
    Public Function Update() As Object
        Dim bTrans As Boolean
        Dim lsSql As String
        Try
            bTrans = clsDataAccessFunctions.BeginTrans("DataSource")
            lsSql = "UPDATE BP_InwardOutward SET "

            lsSql = lsSql & " NoType = " & miNoType & "," & vbCrLf & " Category = " & miCategory & "," & vbCrLf & " InwardOutwardNo = " & clsFunctions.GetQuote(msInwardOutwardNo, False) & "," & vbCrLf & _
                   " InwardOutwardDate = " & clsFunctions.GetQuote(mdtInwardOutwardDate, False) & "," & vbCrLf & " XCoordinate = " & mfXCoordinate & "," & vbCrLf & _
                   " YCoordinate = " & mfYCoordinate & "," & vbCrLf & " IsDigiSigned = " & miIsDigiSigned & "," & vbCrLf & " DocumentPath = " & clsFunctions.GetQuote(msDocumentPath, False) & "," & vbCrLf & " RefSourceID = " & miRefSourceID & "," & vbCrLf & " MessageId = " & miMessageId & "," & vbCrLf & " Remarks = N" & clsFunctions.GetQuote(msRemarks, False)

            lsSql = lsSql & " WHERE ID = " & miId & " And ProposalId = " & miProposalId


            clsDataAccessFunctions.UpdateData(lsSql, "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(True, "DataSource")
        Catch ex As Exception
            ' Errors are logged and rethrown, so the caller learns that the update did not take
            ' place.
            clsDataAccessFunctions.RollBackTrans(True, "DataSource")
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "BP_InwardOutward", "Update", ex.Message())
            Throw
        Finally
            lsSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Each filter is optional. A proposal ID of 0, the All members of the two enums and a message
    ''' ID of 0 or less each drop their condition, so calling with only 0 returns every row.
    ''' </summary>
    Public Function GetInwardOutwardList(ByVal piProposalID As Long, Optional ByVal menNoType As clsEnums.enInwardOutwardType = clsEnums.enInwardOutwardType.All, Optional ByVal menCategory As clsEnums.enInwardOutwardCategory = clsEnums.enInwardOutwardCategory.All, Optional ByVal piMessageId As Integer = 0, Optional ByVal psSortBy As String = " Id ", Optional ByVal pbSortAscending As Boolean = False) As DataTable
        Dim lsSQL As String
        Dim lyDataTable As DataTable
        Try
            ' "where 1 = 1" is always true, which lets every optional filter below start with AND
            ' whether or not an earlier one was added.
            lsSQL = "SELECT ID, ProposalId, NoType, Category, InwardOutwardNo, InwardOutwardDate, Remarks, Version, FileNo, IssuedBy, XCoordinate, YCoordinate, IsDigiSigned, DocumentPath,RefSourceID, MessageId,IssuedByName From BP_InwardOutward where 1 = 1 "
            If piProposalID <> 0 Then  ' To skip ProposalID condition when working in seperate database
                lsSQL = lsSQL & " AND   ProposalID = " & piProposalID
            End If
            If menNoType <> clsEnums.enInwardOutwardType.All Then
                lsSQL = lsSQL & " AND NoType = " & CInt(menNoType)
            End If
            If menCategory <> clsEnums.enInwardOutwardCategory.All Then
                lsSQL = lsSQL & " AND Category = " & CInt(menCategory)
            End If
            If piMessageId > 0 Then
                lsSQL = lsSQL & " AND MessageId = " & piMessageId
            End If
            ' The sort text goes into the SQL only when it is non-empty and matches IsSafeSortBy.
            ' Otherwise the query has no ORDER BY at all. With pbSortAscending False, DESC is
            ' appended after the whole sort text.
            If psSortBy <> "" AndAlso IsSafeSortBy(psSortBy) Then
                lsSQL = lsSQL & " Order By " & psSortBy
                If pbSortAscending = False Then
                    lsSQL = lsSQL & " DESC "
                End If
            End If
             
            lyDataTable = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            ' The return value is evaluated before Finally runs, so clearing lyDataTable there
            ' does not take the table away from the caller.
            Return lyDataTable

        Catch ex As Exception
            ' The error is logged and not rethrown. Control then falls off the end of the
            ' function, so the caller receives Nothing rather than an empty table.
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates.CALRERA", "BP_InwardOutward", "GetInwardOutwardList", ex.Message())
        Finally
            lsSQL = Nothing
            lyDataTable = Nothing
        End Try
    End Function
   
    ''' <summary>
    ''' These parameters share their names with the class fields and shadow them, so inside this
    ''' method miVersion, miIssuedBy, miIsDigiSigned and miRefSourceID are the arguments. The -1
    ''' defaults mean "do not filter". The function always returns Nothing, and its result is the
    ''' object's new state.
    ''' </summary>
    Public Function GetInwardOutwardDetail(ByVal piProposalID As Long, ByVal menNoType As clsEnums.enInwardOutwardType, ByVal menCategory As clsEnums.enInwardOutwardCategory, Optional ByVal miVersion As Integer = -1, Optional ByVal miIssuedBy As Integer = -1, _
         Optional ByVal miIsDigiSigned As Integer = -1, Optional ByVal miRefSourceID As Integer = 0, Optional ByVal piMessageId As Integer = 0, Optional ByVal psSortBy As String = " Id, Version ", Optional ByVal pbSortAscending As Boolean = False) As Object

        Dim lsSQL As String
        Dim lyDataTable As DataTable
        Try

            Dim sDataSourceType As String

            sDataSourceType = UCase(clsDataAccessFunctions.GetDataSourceType())

            ' Only the non-Oracle query limits the result with Top 1. On Oracle all matching rows
            ' come back, and only the first one is used below.
            If sDataSourceType = "ORACLE" Then
                lsSQL = "SELECT ID, ProposalId, NoType, Category, InwardOutwardNo, InwardOutwardDate, Remarks, Version, FileNo, IssuedBy, XCoordinate, YCoordinate,IsDigiSigned, DocumentPath,RefSourceID, MessageId,IssuedByName From BP_InwardOutward where 1 = 1  "
            Else
                lsSQL = "SELECT Top 1 ID, ProposalId, NoType, Category, InwardOutwardNo, InwardOutwardDate, Remarks, Version, FileNo, IssuedBy, XCoordinate, YCoordinate,IsDigiSigned, DocumentPath,RefSourceID, MessageId,IssuedByName From BP_InwardOutward where 1 = 1 "
            End If

            lsSQL = lsSQL & " AND   ProposalID = " & piProposalID
            ' Unlike GetInwardOutwardList, NoType is always filtered here, so passing All compares
            ' against the numeric value of All itself.
            lsSQL = lsSQL & " AND NoType = " & menNoType
            If menCategory <> clsEnums.enInwardOutwardCategory.All Then
                lsSQL = lsSQL & " AND Category = " & CInt(menCategory)
            End If
            If piMessageId > 0 Then
                lsSQL = lsSQL & " AND MessageId = " & piMessageId
            End If
            If miVersion <> -1 Then
                lsSQL = lsSQL & " AND Version = " & miVersion
            End If
            If miIssuedBy <> -1 Then
                lsSQL = lsSQL & " AND IssuedBy = " & miIssuedBy
            End If
            If miIsDigiSigned <> -1 Then
                lsSQL = lsSQL & " AND IsDigiSigned = " & miIsDigiSigned
            End If
            ' RefSourceID defaults to 0 and is filtered only when positive, unlike the -1
            ' convention of the parameters above.
            If miRefSourceID > 0 Then
                lsSQL = lsSQL & " AND RefSourceID = " & miRefSourceID
            End If
            
            If psSortBy <> "" AndAlso IsSafeSortBy(psSortBy) Then
                lsSQL = lsSQL & " Order By " & psSortBy
                If pbSortAscending = False Then
                    lsSQL = lsSQL & " DESC "
                End If
            End If
            lyDataTable = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            ' With no matching row, Ini_Process is not called and every property keeps its
            ' previous value.
            If lyDataTable.Rows.Count > 0 Then
                Ini_Process(lyDataTable.Rows(0))
            End If
        Catch ex As Exception
            ' Failures are logged and swallowed, so a failed lookup looks the same to the caller
            ' as one that found nothing.
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates.CALRERA", "BP_InwardOutward", "GetInwardOutwardDetail", ex.Message())
        Finally
            lsSQL = Nothing
            lyDataTable = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Has no Catch, so a query or conversion error reaches the caller after Finally runs. As with
    ''' GetInwardOutwardDetail, the result is loaded into the object and the return value is always
    ''' Nothing.
    ''' </summary>
    Public Function GetDetailByID(ByVal piID As Long) As Object
        Dim lsSQL As String
        Dim lyDataTable As DataTable
        Try
            lsSQL = "SELECT ID, ProposalId, NoType, Category, InwardOutwardNo, InwardOutwardDate, Remarks, Version, FileNo, IssuedBy, XCoordinate, YCoordinate,IsDigiSigned, DocumentPath,RefSourceID, MessageId,IssuedByName From BP_InwardOutward "
            lsSQL = lsSQL & " WHERE ID = " & piID
            lyDataTable = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            If lyDataTable.Rows.Count > 0 Then
                Ini_Process(lyDataTable.Rows(0))
            End If
        Finally
            lsSQL = Nothing
            lyDataTable = Nothing
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Assigns through the properties, so MessageId passes through its Long-to-Integer narrowing.
    ''' CStr, CInt and the other conversions throw on DBNull, so a NULL in any selected column stops
    ''' the copy partway, leaving earlier properties set and later ones unchanged.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        Id = CInt(pyDataRow("ID"))
        ProposalId = CInt(pyDataRow("ProposalID"))
        NoType = CType(pyDataRow("NoType"), clsEnums.enInwardOutwardType)
        Category = CType(pyDataRow("Category"), clsEnums.enInwardOutwardCategory)
        InwardOutwardNo = CStr(pyDataRow("InwardOutwardNo"))
        Remarks = CStr(pyDataRow("Remarks"))
        Version = CInt(pyDataRow("Version"))
        FileNo = CStr(pyDataRow("FileNo"))
        IssuedBy = CInt(pyDataRow("IssuedBy"))
        InwardOutwardDate = CDate(pyDataRow("InwardOutwardDate"))
        XCoordinate = CDbl(pyDataRow("XCoordinate"))
        YCoordinate = CDbl(pyDataRow("YCoordinate"))
        IsDigiSigned = CShort(pyDataRow("IsDigiSigned"))
        DocumentPath = CStr(pyDataRow("DocumentPath"))
        RefSourceID = CLng(pyDataRow("RefSourceID"))
        MessageId = CLng(pyDataRow("MessageId"))
        IssuedByName = CStr(pyDataRow("IssuedByName"))
    End Sub

    ''' <summary>
    ''' Accepts only word characters, whitespace, commas and periods. "Id, Version" and "t.Id" pass,
    ''' while "Id;" or anything with quotes or parentheses fails. The empty string also matches
    ''' because * allows zero characters, which is why callers test for "" separately.
    ''' </summary>
    Private Shared Function IsSafeSortBy(ByVal psSortBy As String) As Boolean
        Return Regex.IsMatch(psSortBy, "^[\w\s,\.]*$")
    End Function

#End Region
End Class
