' Keeps one NT_ULCOrder row together with two lists of section-specific detail objects and a list
' of ULD data objects, and reads, writes, updates and deletes them through the shared data-access
' helpers. UnderSection decides which detail list is used: US84Order works with ULCUS84 and US19
' with ULCUS19. Create inserts the order row first so that its generated ULCOrderID can be stamped
' on each detail before that detail is saved; the ULD data follows. Load reads the row by ULCID
' and then fetches one detail object for the chosen section. Update and Delete act on the first
' item of the chosen list only.
Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports System.Collections
Public Class NTULCORDER
    ''' <summary>
    ''' Values are stored as plain integers in the UnderSection column; 1 and 2 choose the detail
    ''' list in create, load, update and delete, and any other stored value matches no case, so
    ''' those paths skip detail work.
    ''' </summary>
    Enum ULCUnderSection
        US84Order = 1
        US19 = 2

    End Enum


    Private mlULCID As Long
    Private mlULCOrderID As Long
    ''' <summary>
    ''' Held as Integer and converted to and from ULCUnderSection by the UnderSection property, so
    ''' the INSERT writes the raw number, for example 2 for US19.
    ''' </summary>
    Private miUnderSection As Integer
    Private msOrderNo As String
    Private msRemarks As String
    Private miBICheck As Integer
    ''' <summary>
    ''' Written by the INSERT only; neither the load nor the UPDATE statement reads or sets this
    ''' column.
    ''' </summary>
    Private miULDDATAVerified As Integer
    ''' <summary>
    ''' The lists start empty, so the Count checks work before anything is added; each list must
    ''' hold objects of a single detail type, because items are cast implicitly when enumerated.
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
    ''' <summary>
    ''' The setter replaces the list reference itself, so a caller can pass a prepared list of
    ''' details before calling create.
    ''' </summary>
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

    Public Property ULDData() As ArrayList
        Get
            ULDData = marrULDDATA
        End Get
        Set(ByVal Value As ArrayList)
            marrULDDATA = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets DocType to 1 on every NTULDDATA in ULDData and saves each one in list order; an item of
    ''' another type fails the implicit cast and stops the loop with an exception.
    ''' </summary>
    Private Function createULDData() As Object
        Dim objULDData As NTULDDATA

        Dim lobjEnumerator As IEnumerator = ULDData.GetEnumerator

        While lobjEnumerator.MoveNext
            objULDData = lobjEnumerator.Current
            objULDData.DocType = 1
            objULDData.create()

        End While
    End Function

    Private Function CreateWithNoTransaction() As Object
        Dim objQStr As StringBuilder
        objQStr = New StringBuilder

        Try

            ' The statement is built by concatenation: only the two text fields go through
            ' GetQuote, while the numeric fields are appended as their plain values.
            objQStr.Append("Insert Into NT_ULCOrder ").Append("(ULCID, UnderSection," _
                & "OrderNo, Remarks, BICheck,ULDDATAVerified ) ").Append(" Values (").Append(mlULCID & ", ").Append(miUnderSection & ", ").Append(GetQuote(msOrderNo) & ", ").Append(GetQuote(msRemarks) & ", ").Append(miBICheck & "," & ULDDATAVerified & ")")
            ' AddData hands back the new key, which is stored in ULCOrderID; the detail creators
            ' below read that property, so this assignment must happen before they run.
            ULCOrderID = AddData(objQStr.ToString(), "NT_ULCOrder", "TCDataSource")

            ' Details are created only for the list that matches UnderSection, and only when that
            ' list has items; the other list is ignored even if it has been filled.
            Select Case UnderSection
                Case ULCUnderSection.US84Order
                    If ULCUS84.Count > 0 Then
                        CreateUS84Details()
                    End If

                Case ULCUnderSection.US19
                    If ULCUS19.Count > 0 Then
                        CreateUS19Details()
                    End If

            End Select
            ' ULD data is saved for every section, after the details.
            createULDData()
            ' The value returned is the ULCID that the caller set, not the new ULCOrderID; the
            ' caller reads the new key from the property instead.
            CreateWithNoTransaction = mlULCID

        Catch Ex As Exception
            ' Because the exception is re-thrown, the -1 return value never reaches the caller,
            ' but ULCID on the object stays -1 afterwards.
            CreateWithNoTransaction = -1
            mlULCID = -1
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULCOrder", "Create With No Trasaction", Ex.Message)
            Throw Ex

        Finally
            objQStr = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Public entry point: returns the ULCID, or passes on the exception after it has been logged.
    ''' </summary>
    Public Function create() As Object
        create = CreateWithNoTransaction()

    End Function

    ''' <summary>
    ''' Stamps every ULCUS84Details in the list with the current ULCOrderID and saves it. Although
    ''' public, it depends on ULCOrderID having been set first, as create does.
    ''' </summary>
    Public Function CreateUS84Details() As Object
        Dim objULCUS84Details As ULCUS84Details

        Dim lobjEnumerator As IEnumerator = ULCUS84.GetEnumerator

        While lobjEnumerator.MoveNext
            objULCUS84Details = lobjEnumerator.Current
            objULCUS84Details.ULCOrderID = ULCOrderID
            objULCUS84Details.Create()

        End While


    End Function

    ''' <summary>
    ''' Follows the same pattern as CreateUS84Details, applied to the ULCUS19Detail items.
    ''' </summary>
    Private Function CreateUS19Details() As Object
        Dim objULCUS19Detail As ULCUS19Detail

        Dim lobjEnumerator As IEnumerator = ULCUS19.GetEnumerator

        While lobjEnumerator.MoveNext
            objULCUS19Detail = lobjEnumerator.Current
            objULCUS19Detail.ULCOrderID = ULCOrderID
            objULCUS19Detail.Create()

        End While


    End Function

    ''' <summary>
    ''' Fills this object from the first NT_ULCOrder row with the given ULCID and then loads one
    ''' detail for its section. If no row matches, ULCID becomes 0 so that callers can detect the
    ''' miss. Errors are logged and not re-thrown, so the object may be left partly filled.
    ''' </summary>
    Public Function GetULCOrderByID(ByVal plULCID As Long)


        Dim lobjDataSet As DataSet
        Dim lstrSQLQuery As New StringBuilder

        Try
            ' The 1 = 1 lets the condition that follows always begin with AND.
            lstrSQLQuery.Append(" Select ULCID, UnderSection,").Append("OrderNo, Remarks, BICheck,ULCOrderID  ").Append(" From NT_ULCOrder where 1 = 1 ")

            lstrSQLQuery.Append(" AND ULCID  = ").Append(plULCID)

            lobjDataSet = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lstrSQLQuery.ToString)

            ' Checking for existance of data and setting of form data if data exist.
            If lobjDataSet.Tables(0).Rows.Count <> 0 Then
                ' When several orders share the ULCID, only the first row returned is used.
                Ini_NTULCORDER(lobjDataSet.Tables(0).Rows(0))

                Select Case UnderSection
                    Case ULCUnderSection.US84Order
                        getULCUnderSection84()
                    Case ULCUnderSection.US19
                        getULCUnderSection19()
                End Select

            Else
                ' With no row found, ULCID 0 marks not found; all other fields keep whatever
                ' values they had before.
                mlULCID = 0
            End If

        Catch Ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULC", "GetULCOrderByID", Ex.Message)
        Finally
            ' lobjDataSet is still Nothing if GetData throws, hence the check before Dispose.
            If Not lobjDataSet Is Nothing Then lobjDataSet.Dispose()
            lobjDataSet = Nothing
            lstrSQLQuery = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Copies the columns into properties; ULDDATAVerified is not read, and a DBNull in any of
    ''' these columns makes its assignment throw, which the caller logs.
    ''' </summary>
    Friend Sub Ini_NTULCORDER(ByVal pyDataRow As DataRow)
        '================================================================
        'Routine used to initialize the properties
        ULCID = pyDataRow("ULCID")
        ULCOrderID = pyDataRow("ULCOrderID")
        ' The stored integer is converted to the enum, so a value other than 1 or 2 is kept but
        ' matches no later Select Case.
        UnderSection = pyDataRow("UnderSection")
        OrderNo = pyDataRow("OrderNo")
        Remarks = pyDataRow("Remarks")
        BICheck = pyDataRow("BICheck")

    End Sub

    ''' <summary>
    ''' Looks up the US19 detail for this order and adds it only when its ULCOrderID comes back
    ''' greater than 0, which counts as found; calling again appends a second object rather than
    ''' replacing the first.
    ''' </summary>
    Friend Function getULCUnderSection19()
        Dim lobjULCUS19Detail As New ULCUS19Detail()
        lobjULCUS19Detail.GetULCUS19ByID(ULCOrderID)

        If lobjULCUS19Detail.ULCOrderID > 0 Then
            marrULCUS19.Add(lobjULCUS19Detail)
        End If

    End Function

    ''' <summary>
    ''' Applies the same found check and append behaviour to the US84 detail.
    ''' </summary>
    Friend Function getULCUnderSection84()
        Dim lobjULCUS84Details As New ULCUS84Details()
        lobjULCUS84Details.GetULCUS84ByID(ULCOrderID)

        If lobjULCUS84Details.ULCOrderID > 0 Then
            marrULCUS84.Add(lobjULCUS84Details)
        End If

    End Function

    ''' <summary>
    ''' Rewrites the header row keyed by ULCOrderID from the current properties, then updates the
    ''' first detail of the list chosen by UnderSection; ULCOrderID must already be set, as it is
    ''' after a load or create.
    ''' </summary>
    Public Function Update() As Object
        Dim objQStr As StringBuilder
        objQStr = New StringBuilder

        Try

            objQStr.Append(" UPDate NT_ULCOrder set  ").Append(" ULCID = ").Append(ULCID).Append(",").Append(" UnderSection = ").Append(UnderSection).Append(",").Append(" OrderNo = ").Append(GetQuote(OrderNo)).Append(",").Append(" Remarks = ").Append(GetQuote(Remarks)).Append(",").Append(" BICheck = ").Append(BICheck)


            objQStr.Append(" where ULCOrderID = ").Append(ULCOrderID)
            UpdateData(objQStr.ToString(), "TCDataSource")

            Select Case UnderSection
                Case ULCUnderSection.US84Order
                    updateUS84Details()

                Case ULCUnderSection.US19
                    updateUS19Details()

            End Select


        Catch Ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULCORDER", "Update", Ex.Message)
            Throw Ex

        Finally
            objQStr = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Updates only item 0, which matches the single detail a load adds; an empty list means no
    ''' detail is written.
    ''' </summary>
    Private Function updateUS19Details() As Object
        Dim objULCUS19Detail As New ULCUS19Detail()

        If ULCUS19.Count <> 0 Then
            objULCUS19Detail = ULCUS19(0)
            objULCUS19Detail.Update()

        End If

    End Function


    ''' <summary>
    ''' Updates only item 0 of ULCUS84, and does nothing when the list is empty.
    ''' </summary>
    Private Function updateUS84Details() As Object
        Dim objULCUS84Details As New ULCUS84Details()

        If ULCUS84.Count <> 0 Then
            objULCUS84Details = ULCUS84(0)
            objULCUS84Details.Update()

        End If


    End Function

    ''' <summary>
    ''' Deletes the section's detail first and then every NT_ULCOrder row with this ULCID, which
    ''' removes all orders sharing that ULCID, not just this one.
    ''' </summary>
    Public Function Delete() As Object
        Dim objQStr As StringBuilder
        objQStr = New StringBuilder

        Try

            ' deleteUS84 and deleteUS19 read item 0 without checking Count, so for these two
            ' sections the matching list must hold an item, otherwise ArrayList throws before the
            ' header delete runs.
            Select Case UnderSection
                Case ULCUnderSection.US84Order
                    deleteUS84()
                Case ULCUnderSection.US19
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
        Dim objULCUS19Detail As New ULCUS19Detail()

        objULCUS19Detail = ULCUS19(0)
        objULCUS19Detail.Delete()

    End Function

    Private Function deleteUS84() As Object
        Dim objULCUS84Details As New ULCUS84Details()

        objULCUS84Details = ULCUS84(0)
        objULCUS84Details.Delete()

    End Function

    ''' <summary>
    ''' Returns order rows joined to NT_ULC to add OwnerName and GroupNo; passing -1 drops the ULCID
    ''' filter and returns every order. On error it logs the exception and returns Nothing.
    ''' </summary>
    Public Function getULCORDERList(ByVal plULCID As Long) As DataSet

        Dim lstrSelectSQL As StringBuilder
        lstrSelectSQL = New StringBuilder


        Try
            ' The inner join on ULCID leaves out any order that has no matching NT_ULC row.
            lstrSelectSQL.Append(" Select a.ULCID, ULCOrderID, UnderSection, OrderNo,Remarks, BICheck,OwnerName,a.GroupNo as GroupNo ").Append(" From NT_ULCOrder a, NT_ULC b where 1 = 1 and a.ULCID = b.ULCID ")
            If plULCID <> -1 Then
                lstrSelectSQL.Append(" AND a.ULCID = ").Append(plULCID)

            End If

            getULCORDERList = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lstrSelectSQL.ToString)


        Catch Ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULCNOC", "getULCNOCList", Ex.Message)
        Finally
            lstrSelectSQL = Nothing
        End Try

    End Function
End Class
