Imports System
Imports System.Text
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Public Class NTULCNOC


    Private mlULCID As Long
    Private mlULCNOCID As Long
    Private mlOwnerID As Long
    Private msOwnerName As String
    Private mdNOCArea As Double
    Private msRemarks As String
    Private miBICheck As Integer
    Private msNOCNo As String
    Private miULDDATAVerified As Integer


    ''' <summary>
    ''' Starts as an empty list, so create inserts no detail rows unless the caller adds items or
    ''' replaces the list through ULDData.
    ''' </summary>
    Private marrULDDATA As New ArrayList


    Property NOCNo() As String
        Get
            Return msNOCNo
        End Get
        Set(ByVal Value As String)
            msNOCNo = Value
        End Set
    End Property
    Property ULCID() As Long
        Get
            Return mlULCID
        End Get
        Set(ByVal Value As Long)
            mlULCID = Value
        End Set
    End Property
    Property ULCNOCID() As Long
        Get
            Return mlULCNOCID
        End Get
        Set(ByVal Value As Long)
            mlULCNOCID = Value
        End Set
    End Property
    Property OwnerID() As Long
        Get
            Return mlOwnerID
        End Get
        Set(ByVal Value As Long)
            mlOwnerID = Value
        End Set
    End Property
    Property OwnerName() As String
        Get
            Return msOwnerName
        End Get
        Set(ByVal Value As String)
            msOwnerName = Value
        End Set
    End Property
    Property NOCArea() As Double
        Get
            Return mdNOCArea
        End Get
        Set(ByVal Value As Double)
            mdNOCArea = Value
        End Set
    End Property
    Property Remarks() As String
        Get
            Return msRemarks
        End Get
        Set(ByVal Value As String)
            msRemarks = Value
        End Set
    End Property
    Public Property BICheck() As Integer
        Get
            Return miBICheck
        End Get
        Set(ByVal Value As Integer)
            miBICheck = Value
        End Set
    End Property
    Public Property ULDDATAVerified() As Integer
        Get
            Return miULDDATAVerified
        End Get
        Set(ByVal Value As Integer)
            miULDDATAVerified = Value
        End Set
    End Property
    Public Property ULDData() As ArrayList
        Get
            Return marrULDDATA
        End Get
        Set(ByVal Value As ArrayList)
            marrULDDATA = Value
        End Set
    End Property

    ''' <summary>
    ''' Runs after the NOC row is inserted. Every item must be an NTULDDATA or the loop's cast
    ''' fails. Each item gets DocType 2 and then its own create call. Only DocType is set here, so
    ''' any link back to this NOC must already be on each item.
    ''' </summary>
    Private Function createULDData()
        Dim lobjULDData As NTULDDATA
        For Each lObjULDData In ULDData
            lObjULDData.DocType = 2
            lObjULDData.create()
        Next

    End Function
    Public Function create()

        Dim lStrSQL As New StringBuilder
        Try

            ' ULCNOCID is left out of the column list, so the database assigns it and this
            ' object's ULCNOCID is not updated by the insert. Text values go through GetQuote,
            ' while numbers are joined in as they are.
            lStrSQL.Append("Insert Into NT_ULCNOC ").Append("(ULCID, OwnerID, OwnerName, ").Append(" NOCArea, Remarks, BICheck , NOCNo , ULDDATAVerified ) ").Append(" Values (").Append(mlULCID & ", ").Append(mlOwnerID & ", ").Append(GetQuote(msOwnerName) & ", ").Append(mdNOCArea & ", ").Append(GetQuote(msRemarks) & ", ").Append(miBICheck & "," & GetQuote((msNOCNo)) & "," & ULDDATAVerified & ")")


            ' The return value is whatever AddData gives back. The detail rows are written only
            ' after that insert succeeds. If any detail insert throws, the NOC row is already in
            ' the table.
            create = AddData(lStrSQL.ToString(), "NT_ULCNOC", "TCDataSource")
            createULDData()
        Catch ex As Exception
            create = -1
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULCNOC", "Create", ex.Message)
            ' The error is logged and then rethrown, so callers see the exception and not the -1
            ' set above.
            Throw ex
        Finally
            lStrSQL = Nothing
        End Try

    End Function
    Public Function GetULCNOCByID(ByVal plULCID As Long) As ArrayList
        Dim lStrSQL As New StringBuilder
        Dim lintCtr As Integer
        Dim larrULCNOC As New ArrayList
        Dim lobjNTULCNOC As New NTULCNOC
        Dim ldsData As DataSet
        Try
            ' ULDDATAVerified is not selected, so objects built from this query keep that field at
            ' 0.
            lStrSQL.Append(" Select ULCID, ULCNOCID, OwnerID, OwnerName, ").Append(" NOCArea, Remarks, BICheck , NOCNo ").Append(" From NT_ULCNOC where 1 = 1 ")
            lStrSQL.Append(" AND ULCID = " & plULCID)
            ldsData = GetData(lStrSQL.ToString(), , , "TCDataSource")
            ' Builds one new NTULCNOC per row. For example, three rows with ULCID 7 give a list of
            ' three objects.
            If ldsData.Tables(0).Rows.Count <> 0 Then
                For lintCtr = 0 To ldsData.Tables(0).Rows.Count - 1
                    lobjNTULCNOC = New NTULCNOC
                    Ini_NTULCNOC(ldsData.Tables(0).Rows(lintCtr), lobjNTULCNOC)
                    larrULCNOC.Add(lobjNTULCNOC)
                Next

            Else
                ' With no match, the list comes back empty and this instance's own ULCID is reset
                ' to 0 as a side effect. The objects in the list are separate instances.
                mlULCID = 0
            End If

            GetULCNOCByID = larrULCNOC
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULC", "GetULCList", ex.Message)
            Throw
        Finally

            If ldsData IsNot Nothing Then
                ldsData.Dispose()
            End If
            ldsData = Nothing
            lStrSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fills the object it is given in place, because NTULCNOC is a reference type. Setting the
    ''' local variable to Nothing afterwards does not affect the caller's object. ULDDATAVerified
    ''' and ULDData are not touched. Each column goes through an implicit conversion, so a DBNull
    ''' value in a column such as Remarks raises a cast error.
    ''' </summary>
    Friend Sub Ini_NTULCNOC(ByVal pyDataRow As DataRow, ByVal ayULCNOC As NTULCNOC)
        Dim objNULCNOC As NTULCNOC = ayULCNOC
        With objNULCNOC
            .ULCID = pyDataRow("ULCID")
            .ULCNOCID = pyDataRow("ULCNOCID")
            .OwnerID = pyDataRow("OwnerID")
            .OwnerName = pyDataRow("OwnerName")
            .NOCArea = pyDataRow("NOCArea")
            .Remarks = pyDataRow("Remarks")
            .BICheck = pyDataRow("BICheck")
            .NOCNo = pyDataRow("NOCNo")
        End With
        objNULCNOC = Nothing
    End Sub

    Public Function Update()


        Dim lStrSQL As New StringBuilder
        Try

            ' Every listed column is overwritten from the current properties, ULCID included.
            ' ULDDATAVerified is not written, so an update leaves its stored value unchanged.
            lStrSQL.Append(" UPDate NT_ULCNOC set  ").Append(" ULCID = " & ULCID & ",").Append(" OwnerID = " & OwnerID & ",").Append(" OwnerName = " & GetQuote(OwnerName) & ",").Append(" NOCArea = " & NOCArea & ",").Append(" Remarks = " & GetQuote(Remarks) & ",").Append(" NOCNo = " & GetQuote(NOCNo) & ",").Append(" BICheck = " & BICheck)

            ' Rows are matched on ULCNOCID, so the object must carry a loaded ID. An ID of 0
            ' matches only a row whose ULCNOCID is 0.
            lStrSQL.Append(" where ULCNOCID = " & ULCNOCID)
            UpdateData(lStrSQL.ToString(), "TCDataSource")

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULCNOC", "Update", ex.Message)
            Throw ex
        Finally
            lStrSQL = Nothing
        End Try
    End Function
    Public Function Delete()
        Dim lStrSQL As New StringBuilder
        Try

            ' Rows are matched on ULCID, not ULCNOCID, so one call removes every NOC row under
            ' that ULC.
            lStrSQL.Append(" Delete From NT_ULCNOC Where ULCID = " & ULCID)
            DeleteData(lStrSQL.ToString(), "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULCNOC", "Delete", ex.Message)
            Throw ex
        Finally
            lStrSQL = Nothing
        End Try


    End Function
    Public Function getULCNOCList(ByVal plULCID As Long) As DataSet
        Dim lStrSQL As New StringBuilder
        Try

            lStrSQL.Append(" Select ULCID, ULCNOCID, OwnerID, OwnerName,NOCArea, Remarks, BICheck , NOCNo ").Append(" From NT_ULCNOC where 1 = 1 ")
            ' Passing -1 skips the filter and returns all rows. Any other value, such as 5, adds "
            ' AND ULCID = 5". The "where 1 = 1" lets that clause be appended without a special
            ' case.
            If plULCID <> -1 Then
                lStrSQL.Append(" AND ULCID = " & plULCID)
            End If
            getULCNOCList = GetData(lStrSQL.ToString(), , , "TCDataSource")
        Catch ex As Exception
            ' Unlike the other methods, this one logs without rethrowing, so on failure the
            ' function returns Nothing.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULCNOC", "getULCNOCList", ex.Message)
        Finally
            lStrSQL = Nothing
        End Try

    End Function
End Class
