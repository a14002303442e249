' Holds one NT_ULCUnderSection20a1 header, identified by ULCUS20a1ID and linked to an order by
' ULCOrderID, plus an ArrayList of ULCUS20a1TableScheme children. Create inserts the header,
' stores the identifier AddData returns, and only then stamps it on each child and inserts the
' children. Update rewrites the header by ULCUS20a1ID, then replaces the children by deleting them
' all and inserting the list again. getUS20a1Head fills the header and reloads the children for
' the identifier it ends with. Write failures are logged and raised again.
Imports Microsoft.VisualBasic
Imports System.Text
Imports System.Data
Imports RALNETEC.DataAccess
Public Class ULCUS20a1
    ''' <summary>
    ''' Zero until Create assigns it or a load finds a row; getUS20a1Head also resets it to 0 on a
    ''' miss.
    ''' </summary>
    Private mlULCUS20a1ID As Long = 0
    Private mlULCOrderID As Long = 0
    Private miTypeOfScheme As Int32 = 0
    ''' <summary>
    ''' Starts at 2, as does miIsHandedFree, and Create writes these starting values unchanged when
    ''' the caller sets nothing.
    ''' </summary>
    Private miIsUS84AmgSubmitted As Int32 = 2
    Private msUS84AmgDetails As String
    Private msInwardNo As String
    ''' <summary>
    ''' Starts at a fixed literal instead of Date's default, and Create writes that literal when the
    ''' property is never set.
    ''' </summary>
    Private mdtApplicationDate As Date = #1/1/1900#
    Private msVillage As String
    Private msSurveyNo As String
    Private mdTotalSurplusArea As Double = 0
    Private mdLandDetained As Double = 0
    Private mdLandUnderScheme As Double = 0
    Private mdAreaReservation As Double = 0
    Private mdLandHandedOver As Double = 0
    Private mdExemptedArea As Double = 0
    Private mdOpenSpace As Double = 0
    Private mdNetArea As Double = 0
    Private miIsHandedFree As Int32 = 2
    Private mdBuildUpAreaSold As Double = 0
    ''' <summary>
    ''' Created empty so that Create and Update can loop over it even when the caller adds no
    ''' children.
    ''' </summary>
    Private marrULCUS20aTableScheme As New ArrayList

    Public Function Create()

        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append(" Insert Into NT_ULCUnderSection20a1 ")
            lsSQL.Append("(ULCOrderID,TypeOfScheme,IsUS84AmgSubmitted,US84AmgDetails,InwardNo,ApplicationDate,Village,SurveyNo,")
            lsSQL.Append(" TotalSurplusArea,LandDetained,LandUnderScheme,AreaReservation,LandHandedOver,ExemptedArea,OpenSpace,NetArea,IsHandedFree,BuildUpAreaSold )")
            lsSQL.Append(" Values (")
            lsSQL.Append(ULCOrderID).Append(",") _
                .Append(TypeOfScheme).Append(",") _
                .Append(IsUS84AmgSubmitted).Append(",") _
                .Append(clsFunctions.GetQuote(US84AmgDetails, False)).Append(",") _
                .Append(clsFunctions.GetQuote(InwardNo, False)).Append(",") _
                .Append(clsFunctions.GetQuote(ApplicationDate, False)).Append(",") _
                .Append(clsFunctions.GetQuote(Village, False)).Append(",") _
                .Append(clsFunctions.GetQuote(SurveyNo, False)).Append(",") _
                .Append(TotalSurplusArea).Append(",") _
                .Append(LandDetained).Append(",") _
                .Append(LandUnderScheme).Append(",") _
                .Append(AreaReservation).Append(",") _
                .Append(LandHandedOver).Append(",") _
                .Append(ExemptedArea).Append(",") _
                .Append(OpenSpace).Append(",") _
                .Append(NetArea).Append(",") _
                .Append(IsHandedFree).Append(",") _
                .Append(BuildUpAreaSold) _
                .Append(")")
            ' The value AddData returns becomes ULCUS20a1ID, which createUS20TableScheme then
            ' copies onto each child, so this assignment must come before the child inserts.
            Me.ULCUS20a1ID = clsDataAccessFunctions.AddData(lsSQL.ToString, "NT_ULCUnderSection20a1", "TCDataSource", Nothing)

            ' A child failure propagates out of Create after the header insert has already been
            ' issued.
            createUS20TableScheme()
        Catch lex As Exception
            Create = -1
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ULCUS20a1", "Create", lex.Message)
            Throw lex
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Every list item must be a ULCUS20a1TableScheme, because For Each casts each element to that
    ''' type. Before its insert, each child's parent identifier is overwritten with this header's.
    ''' </summary>
    Private Function createUS20TableScheme()
        Dim lUS20ts As New ULCUS20a1TableScheme

        Try
            For Each lUS20ts In ULCUS20aTableScheme
                lUS20ts.ULCUS20a1ID = Me.ULCUS20a1ID
                lUS20ts.Create()
            Next
        Catch ex As Exception
            ' Throw without an argument re-raises the same exception to Create, which logs it.
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Rewrites every header column for the row matching ULCUS20a1ID, so that property must already
    ''' hold a stored identifier from Create or getUS20a1Head. At 0, the WHERE clause matches no row
    ''' unless one has identifier 0.
    ''' </summary>
    Public Function Update()
        Dim lsSQL As New StringBuilder

        Try
            lsSQL.Append(" UPDate NT_ULCUnderSection20a1 set  ")
            ' ULCOrderID is in the SET list, so changing the property moves this header to another
            ' order.
            lsSQL.Append(" ULCOrderID = " & Me.ULCOrderID)
            lsSQL.Append("," & "TypeOfScheme = " & Me.TypeOfScheme) _
                    .Append("," & "IsUS84AmgSubmitted = " & Me.IsUS84AmgSubmitted) _
                    .Append("," & "US84AmgDetails = " & clsFunctions.GetQuote(Me.US84AmgDetails, False)) _
                    .Append("," & "InwardNo = " & clsFunctions.GetQuote(Me.InwardNo, False)) _
                    .Append("," & "ApplicationDate = " & clsFunctions.GetQuote(Me.ApplicationDate, False)) _
                    .Append("," & "Village = " & clsFunctions.GetQuote(Me.Village, False)) _
                    .Append("," & "SurveyNo = " & clsFunctions.GetQuote(Me.SurveyNo, False)) _
                    .Append("," & "TotalSurplusArea = " & Me.TotalSurplusArea) _
                    .Append("," & "LandDetained = " & Me.LandDetained) _
                    .Append("," & "LandUnderScheme = " & Me.LandUnderScheme) _
                    .Append("," & "AreaReservation = " & Me.AreaReservation) _
                    .Append("," & "LandHandedOver = " & Me.LandHandedOver) _
                    .Append("," & "ExemptedArea = " & Me.ExemptedArea) _
                    .Append("," & "OpenSpace = " & Me.OpenSpace) _
                    .Append("," & "NetArea = " & Me.NetArea) _
                    .Append("," & "IsHandedFree = " & Me.IsHandedFree) _
                    .Append("," & "BuildUpAreaSold = " & clsFunctions.GetQuote(CStr(Me.BuildUpAreaSold), False))

            lsSQL.Append(" where ULCUS20a1ID = ").Append(ULCUS20a1ID)
            clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource", Nothing)

            ' Children are replaced only after the header statement has been issued.
            updateUS20aTableScheme()
        Catch lex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ULCUS20a1", "Update", lex.Message)
            Throw lex
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Replaces the stored children with the in-memory list: one Delete clears every row for this
    ''' header, then each list item is inserted again. With three items, three inserts follow the
    ''' single delete. With an empty list, the header is left with no children.
    ''' </summary>
    Private Function updateUS20aTableScheme()
        Dim lUS20ts As New ULCUS20a1TableScheme
        Try
            ' The instance created above only carries the header identifier into Delete; the loop
            ' then reuses the variable for the list items.
            lUS20ts.ULCUS20a1ID = Me.ULCUS20a1ID
            lUS20ts.Delete()

            For Each lUS20ts In ULCUS20aTableScheme
                lUS20ts.ULCUS20a1ID = Me.ULCUS20a1ID
                lUS20ts.Create()
            Next
        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Loads a header for plULCOrderID, narrowed to one header when plULCUS20a1ID is given, where
    ''' -1 means no narrowing. getUS20a1Head(10) filters on ULCOrderID = 10 alone, while
    ''' getUS20a1Head(10, 5) also adds ULCUS20a1ID = 5.
    ''' </summary>
    Public Function getUS20a1Head(ByVal plULCOrderID As Long, Optional ByVal plULCUS20a1ID As Long = -1)
        Dim lsSQL As New System.Text.StringBuilder
        Dim ldt As DataTable
        Try
            lsSQL.Append(" Select * from  ") _
                    .Append(" NT_ULCUnderSection20a1 where ULCOrderID = ").Append(plULCOrderID)
            If plULCUS20a1ID <> -1 Then lsSQL.Append(" AND ULCUS20a1ID = ").Append(plULCUS20a1ID)

            ldt = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            ' Only the first row is used. With several headers for the order and no ORDER BY, the
            ' database decides which row comes first. On a miss, only ULCUS20a1ID is reset and the
            ' other properties keep their earlier values.
            If ldt.Rows.Count > 0 Then

                Ini_NTULCUS20a1(ldt.Rows(0))
            Else
                Me.ULCUS20a1ID = 0

            End If
            ' Runs on hits and misses alike, so after a miss the list is reloaded for identifier
            ' 0.
            getULCUS20aTableScheme()

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ULCUS20a1", "getUS20a1Head", ex.Message)
            ' Unlike the lookup in ULCUS19DetailCALRERA, failures here are logged and then raised
            ' again.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Every column read here must be present and non-null, because converting DBNull to these
    ''' property types throws. This fills the header only, not the child list.
    ''' </summary>
    Friend Sub Ini_NTULCUS20a1(ByVal pyDataRow As DataRow)
        ULCUS20a1ID = pyDataRow("ULCUS20a1ID")
        ULCOrderID = pyDataRow("ULCOrderID")
        TypeOfScheme = pyDataRow("TypeOfScheme")
        IsUS84AmgSubmitted = pyDataRow("IsUS84AmgSubmitted")
        US84AmgDetails = pyDataRow("US84AmgDetails")
        InwardNo = pyDataRow("InwardNo")
        ApplicationDate = pyDataRow("ApplicationDate")
        Village = pyDataRow("Village")
        SurveyNo = pyDataRow("SurveyNo")
        TotalSurplusArea = pyDataRow("TotalSurplusArea")
        LandDetained = pyDataRow("LandDetained")
        LandUnderScheme = pyDataRow("LandUnderScheme")
        AreaReservation = pyDataRow("AreaReservation")
        LandHandedOver = pyDataRow("LandHandedOver")
        ExemptedArea = pyDataRow("ExemptedArea")
        OpenSpace = pyDataRow("OpenSpace")
        NetArea = pyDataRow("NetArea")
        IsHandedFree = pyDataRow("IsHandedFree")
        BuildUpAreaSold = pyDataRow("BuildUpAreaSold")
    End Sub
    ''' <summary>
    ''' Replaces the list in place. If the query fails, the error is raised and the list is kept.
    ''' </summary>
    Public Function getULCUS20aTableScheme()
        Dim newULCUS20a1 As New ULCUS20a1TableScheme
        ' Asks for the ArrayList form, so each entry is a separate ULCUS20a1TableScheme that
        ' Update can insert again. ULCUS20a1ID must be loaded first, which getUS20a1Head does
        ' before calling this.
        marrULCUS20aTableScheme = newULCUS20a1.getUS20aTableSchemeDetails(Me.ULCUS20a1ID, False)
    End Function
    ''' <summary>
    ''' Returns the joined child rows, including the TSDesc column, as a DataSet and leaves the
    ''' in-memory list untouched.
    ''' </summary>
    Public Function getULCUS20aTableSchemeDataSet() As DataSet
        Dim newULCUS20a1 As New ULCUS20a1TableScheme
        getULCUS20aTableSchemeDataSet = newULCUS20a1.getUS20aTableSchemeDetails(Me.ULCUS20a1ID, True)
    End Function

    Public Property ULCUS20a1ID() As Long
        Get
            Return mlULCUS20a1ID
        End Get
        Set(ByVal Value As Long)
            mlULCUS20a1ID = Value
        End Set
    End Property
    Public Property ULCOrderID() As Long
        Get
            Return mlULCOrderID
        End Get
        Set(ByVal Value As Long)
            mlULCOrderID = Value
        End Set
    End Property
    Public Property TypeOfScheme() As Int32
        Get
            Return miTypeOfScheme
        End Get
        Set(ByVal Value As Int32)
            miTypeOfScheme = Value
        End Set
    End Property
    Public Property IsUS84AmgSubmitted() As Int32
        Get
            Return miIsUS84AmgSubmitted
        End Get
        Set(ByVal Value As Int32)
            miIsUS84AmgSubmitted = Value
        End Set
    End Property
    Public Property US84AmgDetails() As String
        Get
            Return msUS84AmgDetails
        End Get
        Set(ByVal Value As String)
            msUS84AmgDetails = Value
        End Set
    End Property
    Public Property InwardNo() As String
        Get
            Return msInwardNo
        End Get
        Set(ByVal Value As String)
            msInwardNo = Value
        End Set
    End Property
    Public Property ApplicationDate() As Date
        Get
            Return mdtApplicationDate
        End Get
        Set(ByVal Value As Date)
            mdtApplicationDate = Value
        End Set
    End Property
    Public Property Village() As String
        Get
            Return msVillage
        End Get
        Set(ByVal Value As String)
            msVillage = Value
        End Set
    End Property
    Public Property SurveyNo() As String
        Get
            Return msSurveyNo
        End Get
        Set(ByVal Value As String)
            msSurveyNo = Value
        End Set
    End Property
    Public Property TotalSurplusArea() As Double
        Get
            Return mdTotalSurplusArea
        End Get
        Set(ByVal Value As Double)
            mdTotalSurplusArea = Value
        End Set
    End Property
    Public Property LandDetained() As Double
        Get
            Return mdLandDetained
        End Get
        Set(ByVal Value As Double)
            mdLandDetained = Value
        End Set
    End Property
    Public Property LandUnderScheme() As Double
        Get
            Return mdLandUnderScheme
        End Get
        Set(ByVal Value As Double)
            mdLandUnderScheme = Value
        End Set
    End Property
    Public Property AreaReservation() As Double
        Get
            Return mdAreaReservation
        End Get
        Set(ByVal Value As Double)
            mdAreaReservation = Value
        End Set
    End Property
    Public Property LandHandedOver() As Double
        Get
            Return mdLandHandedOver
        End Get
        Set(ByVal Value As Double)
            mdLandHandedOver = Value
        End Set
    End Property
    Public Property ExemptedArea() As Double
        Get
            Return mdExemptedArea
        End Get
        Set(ByVal Value As Double)
            mdExemptedArea = Value
        End Set
    End Property
    Public Property OpenSpace() As Double
        Get
            Return mdOpenSpace
        End Get
        Set(ByVal Value As Double)
            mdOpenSpace = Value
        End Set
    End Property
    Public Property NetArea() As Double
        Get
            Return mdNetArea
        End Get
        Set(ByVal Value As Double)
            mdNetArea = Value
        End Set
    End Property
    Public Property IsHandedFree() As Int32
        Get
            Return miIsHandedFree
        End Get
        Set(ByVal Value As Int32)
            miIsHandedFree = Value
        End Set
    End Property
    Public Property BuildUpAreaSold() As Double
        Get
            Return mdBuildUpAreaSold
        End Get
        Set(ByVal Value As Double)
            mdBuildUpAreaSold = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the caller's own ArrayList reference, so later changes the caller makes to
    ''' that list are what Create and Update write.
    ''' </summary>
    Public Property ULCUS20aTableScheme() As ArrayList
        Get
            Return marrULCUS20aTableScheme
        End Get
        Set(ByVal Value As ArrayList)
            marrULCUS20aTableScheme = Value
        End Set
    End Property
End Class
