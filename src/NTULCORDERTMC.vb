' Holds one NT_ULCOrder row and two lists of detail objects, with a three-value section enum, and
' maps the row to that table through the shared data-access helpers. Create inserts only the order
' row and keeps the generated ULCOrderID; the detail creators are separate calls that must come
' after it. Load reads the row by ULCID and, for US84Order or US22, adds one detail object to
' ULCUS84 or ULCUS19. Update rewrites only the header row, while Delete removes the chosen
' section's first detail before deleting the order rows for the ULCID.
Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports System.Collections
Public Class NTULCORDERTMC
    ''' <summary>
    ''' US84Order and US22 choose the detail handling in load and delete; US20a1 has no detail path
    ''' in either.
    ''' </summary>
    Enum ULCUnderSection
        US84Order = 1
        US20a1 = 2
        US22 = 3
    End Enum

    Private mlULCID As Long
    Private mlULCOrderID As Long
    Private miUnderSection As Integer
    Private msOrderNo As String
    Private msRemarks As String
    Private miBICheck As Integer
    ''' <summary>
    ''' Written by the INSERT only, and never loaded back.
    ''' </summary>
    Private miULDDATAVerified As Integer
    ''' <summary>
    ''' Going by the casts in the create, load and delete paths, ULCUS19 holds ULCUS19DetailCALRERA
    ''' objects and ULCUS84 holds ULCUS84HeadCALRERA objects.
    ''' </summary>
    Private marrULCUS19 As ArrayList = New ArrayList
    Private marrULCUS84 As ArrayList = New ArrayList
    Private marrULDDATA As ArrayList = New ArrayList


    Public Property ULCID() As Long
        Get
            ULCID = mlULCID
        End Get
        Set(ByVal Value As Long)
            mlULCID = Value
        End Set
    End Property


    Public Property ULCOrderID() As Long
        Get
            ULCOrderID = mlULCOrderID
        End Get
        Set(ByVal Value As Long)
            mlULCOrderID = Value
        End Set
    End Property

    Public Property UnderSection() As ULCUnderSection
        Get
            UnderSection = miUnderSection
        End Get
        Set(ByVal Value As ULCUnderSection)
            miUnderSection = Value
        End Set
    End Property
    Public Property OrderNo() As String
        Get
            OrderNo = msOrderNo
        End Get
        Set(ByVal Value As String)
            msOrderNo = Value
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
    Public Property BICheck() As Integer
        Get
            BICheck = miBICheck
        End Get
        Set(ByVal Value As Integer)
            miBICheck = Value
        End Set
    End Property

    Public Property ULDDATAVerified() As Integer
        Get
            ULDDATAVerified = miULDDATAVerified
        End Get
        Set(ByVal Value As Integer)
            miULDDATAVerified = Value
        End Set
    End Property
    Public Property ULCUS19() As ArrayList
        Get
            ULCUS19 = marrULCUS19
        End Get
        Set(ByVal Value As ArrayList)
            marrULCUS19 = Value
        End Set
    End Property

    Public Property ULCUS84() As ArrayList
        Get
            ULCUS84 = marrULCUS84
        End Get
        Set(ByVal Value As ArrayList)
            marrULCUS84 = Value
        End Set
    End Property

    ''' <summary>
    ''' The list is kept with the order, but no method in this class reads or saves it.
    ''' </summary>
    Public Property ULDData() As ArrayList
        Get
            ULDData = marrULDDATA
        End Get
        Set(ByVal Value As ArrayList)
            marrULDDATA = Value
        End Set
    End Property
    Private Function CreateWithNoTransaction() As Object
        Dim objQStr As StringBuilder
        objQStr = New StringBuilder

        Try

            ' Only the text fields go through GetQuote; the numbers, including the section as its
            ' integer, are appended unchanged.
            objQStr.Append("Insert Into NT_ULCOrder ").Append("(ULCID, UnderSection," _
                & "OrderNo, Remarks, BICheck,ULDDATAVerified ) ").Append(" Values (").Append(mlULCID & ", ").Append(miUnderSection & ", ").Append(GetQuote(msOrderNo) & ", ").Append(GetQuote(msRemarks) & ", ").Append(miBICheck & "," & ULDDATAVerified & ")")
            ' The generated key is kept in ULCOrderID; CreateUS84Details and CreateUS19Details
            ' read it, so they must be called after this.
            ULCOrderID = AddData(objQStr.ToString(), "NT_ULCOrder", "TCDataSource")
            ' Returns the caller's ULCID, not the new key.
            CreateWithNoTransaction = mlULCID

        Catch Ex As Exception
            ' The exception is re-thrown after logging, so the -1 remains visible only through
            ' ULCID on the object.
            CreateWithNoTransaction = -1
            mlULCID = -1
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULCOrder", "Create With No Trasaction", Ex.Message)
            Throw Ex

        Finally
            objQStr = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Returns the result of CreateWithNoTransaction, the ULCID. Failure reaches the caller as
    ''' the exception.
    ''' </summary>
    Public Function create() As Object
        create = CreateWithNoTransaction()

    End Function

    ''' <summary>
    ''' Each list item is cast to ULCUS84HeadCALRERA and given the current ULCOrderID, so create must
    ''' have set that key before this runs.
    ''' </summary>
    Public Function CreateUS84Details() As Object
        Dim objULCUS84Head As ULCUS84HeadCALRERA

        Dim lobjEnumerator As IEnumerator = ULCUS84.GetEnumerator

        While lobjEnumerator.MoveNext
            objULCUS84Head = lobjEnumerator.Current
            objULCUS84Head.ULCOrderID = ULCOrderID
            objULCUS84Head.Create()

        End While


    End Function

    ''' <summary>
    ''' Works the same way as CreateUS84Details, applied to the ULCUS19DetailCALRERA items.
    ''' </summary>
    Private Function CreateUS19Details() As Object
        Dim objULCUS19Dtl As ULCUS19DetailCALRERA

        Dim lobjEnumerator As IEnumerator = ULCUS19.GetEnumerator

        While lobjEnumerator.MoveNext
            objULCUS19Dtl = lobjEnumerator.Current
            objULCUS19Dtl.ULCOrderID = ULCOrderID
            objULCUS19Dtl.Create()

        End While


    End Function

    ''' <summary>
    ''' Loads the first row for the ULCID, then one detail when the section is US84Order or US22;
    ''' US20a1 and unknown values load no detail. A miss sets ULCID to 0, and errors are logged
    ''' without reaching the caller.
    ''' </summary>
    Public Function GetULCOrderByID(ByVal plULCID As Long)


        Dim lobjDataSet As DataSet
        Dim lstrSQLQuery As New StringBuilder

        Try
            lstrSQLQuery.Append(" Select ULCID, UnderSection,").Append("OrderNo, Remarks, BICheck,ULCOrderID  ").Append(" From NT_ULCOrder where 1 = 1 ")

            lstrSQLQuery.Append(" AND ULCID  = ").Append(plULCID)

            lobjDataSet = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lstrSQLQuery.ToString)

            ' Checking for existance of data and setting of form data if data exist.
            If lobjDataSet.Tables(0).Rows.Count <> 0 Then
                Ini_NTULCORDER(lobjDataSet.Tables(0).Rows(0))

                Select Case UnderSection
                    Case ULCUnderSection.US84Order
                        getULCUnderSection84()
                    ' US22 orders keep their detail in the ULCUS19 list and load it through the
                    ' US19 reader.
                    Case ULCUnderSection.US22
                        getULCUnderSection19()
                    ' This case is empty, so US20a1 loads no detail object.
                    Case ULCUnderSection.US20a1

                End Select

            Else
                mlULCID = 0
            End If

        Catch Ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULCTMC", "GetULCOrderByID", Ex.Message)
        Finally
            ' lobjDataSet is still Nothing if GetData throws, hence the check before Dispose.
            If Not lobjDataSet Is Nothing Then lobjDataSet.Dispose()
            lobjDataSet = Nothing
            lstrSQLQuery = Nothing
        End Try

    End Function

    ''' <summary>
    ''' ULDDATAVerified is not copied; a DBNull column makes its assignment throw, which
    ''' GetULCOrderByID logs.
    ''' </summary>
    Friend Sub Ini_NTULCORDER(ByVal pyDataRow As DataRow)
        '================================================================
        'Routine used to initialize the properties
        ULCID = pyDataRow("ULCID")
        ULCOrderID = pyDataRow("ULCOrderID")
        UnderSection = pyDataRow("UnderSection")
        OrderNo = pyDataRow("OrderNo")
        Remarks = pyDataRow("Remarks")
        BICheck = pyDataRow("BICheck")

    End Sub

    ''' <summary>
    ''' The detail object is added whether or not the lookup found data, so a non-zero Count alone
    ''' does not show that a stored detail exists.
    ''' </summary>
    Friend Function getULCUnderSection19()
        Dim lobjULCUS19DetailCALRERA As New ULCUS19DetailCALRERA()
        lobjULCUS19DetailCALRERA.GetULCUS19ByID(ULCOrderID)

        marrULCUS19.Add(lobjULCUS19DetailCALRERA)

    End Function

    Friend Function getULCUnderSection84()
        Dim lobjULCUS84HeadCALRERA As New ULCUS84HeadCALRERA()
        ' Loaded by passing ULCOrderID and -1 to getUS84Head, then appended whatever the result of
        ' that lookup.
        lobjULCUS84HeadCALRERA.getUS84Head(ULCOrderID, -1)

        marrULCUS84.Add(lobjULCUS84HeadCALRERA)

    End Function

    ''' <summary>
    ''' Rewrites the header row keyed by ULCOrderID from the current properties; the detail lists
    ''' are not written here.
    ''' </summary>
    Public Function Update() As Object
        Dim objQStr As StringBuilder
        objQStr = New StringBuilder

        Try

            objQStr.Append(" UPDate NT_ULCOrder set  ").Append(" ULCID = ").Append(ULCID).Append(",").Append(" UnderSection = ").Append(UnderSection).Append(",").Append(" OrderNo = ").Append(GetQuote(OrderNo)).Append(",").Append(" Remarks = ").Append(GetQuote(Remarks)).Append(",").Append(" BICheck = ").Append(BICheck)


            objQStr.Append(" where ULCOrderID = ").Append(ULCOrderID)
            UpdateData(objQStr.ToString(), "TCDataSource")


        Catch Ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULCORDER", "Update", Ex.Message)
            Throw Ex

        Finally
            objQStr = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Updates only item 0 of ULCUS19, and does nothing when the list is empty.
    ''' </summary>
    Private Function updateUS19Details() As Object
        Dim objULCUS19Detail As New ULCUS19DetailCALRERA()

        If ULCUS19.Count <> 0 Then
            objULCUS19Detail = ULCUS19(0)
            objULCUS19Detail.Update()

        End If

    End Function


    ''' <summary>
    ''' Item 0 is cast to ULCUS84DetailsCALRERA, so the list must hold that type whenever this runs.
    ''' </summary>
    Private Function updateUS84Details() As Object
        Dim objULCUS84Details As New ULCUS84DetailsCALRERA()

        If ULCUS84.Count <> 0 Then
            objULCUS84Details = ULCUS84(0)
            objULCUS84Details.Update()

        End If


    End Function

    ''' <summary>
    ''' Removes the section's first detail and then every NT_ULCOrder row with this ULCID; for
    ''' US84Order and US22 the matching list needs at least one item, because item 0 is read without
    ''' a Count check.
    ''' </summary>
    Public Function Delete() As Object
        Dim objQStr As StringBuilder
        objQStr = New StringBuilder

        Try

            Select Case UnderSection
                Case ULCUnderSection.US84Order
                    deleteUS84()
                Case ULCUnderSection.US22
                    deleteUS19()
            End Select

            objQStr.Append(" Delete From NT_ULCOrder Where ULCID = ").Append(ULCID)
            DeleteData(objQStr.ToString(), "TCDataSource")

        Catch Ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULCORDER", "Delete", Ex.Message)
            Throw Ex

        Finally
            objQStr = Nothing
        End Try


    End Function

    Private Function deleteUS19() As Object
        Dim objULCUS19Detail As New ULCUS19DetailCALRERA()

        objULCUS19Detail = ULCUS19(0)
        objULCUS19Detail.Delete()

    End Function

    Private Function deleteUS84() As Object
        Dim objULCUS84Details As New ULCUS84HeadCALRERA()

        objULCUS84Details = ULCUS84(0)
        objULCUS84Details.Delete()

    End Function

    ''' <summary>
    ''' Returns order rows for one ULCID, or every row when -1 is passed, with no owner columns; on
    ''' error it logs and returns Nothing.
    ''' </summary>
    Public Function getULCORDERList(ByVal plULCID As Long) As DataSet

        Dim lstrSelectSQL As StringBuilder
        lstrSelectSQL = New StringBuilder


        Try
            ' The 1 = 1 lets the optional ULCID filter be appended with AND.
            lstrSelectSQL.Append(" Select ULCID, ULCOrderID, UnderSection, OrderNo,Remarks, BICheck ").Append(" From NT_ULCOrder where 1 = 1 ")
            If plULCID <> -1 Then
                lstrSelectSQL.Append(" AND ULCID = ").Append(plULCID)

            End If

            getULCORDERList = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lstrSelectSQL.ToString)


        Catch Ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULCNOC", "getULCNOCList", Ex.Message)
        Finally
            lstrSelectSQL = Nothing
        End Try

    End Function
End Class
