Imports Xunit

''' <summary>
''' Development-plan reservation types (with their duplicate checks) and the reserved plots of
''' each type, run through the library's classes against the database stand-in.
''' </summary>
Public Class ReservationTests

    ''' <summary>
    ''' The constructor runs before every test, and the counts below assume both tables start
    ''' without rows.
    ''' </summary>
    Public Sub New()
        Empty("BPMST_Reservation", "BP_Reservation_Details")
    End Sub

    ''' <summary>
    ''' CreateReservation fills ResId on the object, which callers read afterwards.
    ''' </summary>
    Private Shared Function AddType(ByVal psName As String, ByVal psShortName As String) As BPTMC_Reservation_Master
        Dim lobjType As New BPTMC_Reservation_Master With {.ReservationName = psName, .ResShortName = psShortName}
        lobjType.CreateReservation()
        Return lobjType
    End Function

    ''' <summary>
    ''' Every plot is created with village Wakad, org 2 and sector 4 unless overridden. The list
    ''' tests filter on these values.
    ''' </summary>
    Private Shared Function AddDetail(ByVal plType As Long, ByVal psNo As String, ByVal pdArea As Double, Optional ByVal piSector As Integer = 4) As BPTMC_Reservation_Detail
        Dim lobjDetail As New BPTMC_Reservation_Detail With {.ReservationType = plType, .ReservationNo = psNo, .Sector = piSector,
            .VillageName = "Wakad", .ReservationArea = pdArea, .SNo_HNo = "S.No 14", .OwnerShip_Land = "Private", .OrgID = 2,
            .ReservedPlotStatus = BPTMC_Reservation_Detail.StatusOfReservedPlot.NonPriority, .TDRDate = #3/1/2024#}
        lobjDetail.Create()
        Return lobjDetail
    End Function

    <Fact>
    Public Sub ReservationTypeIsCreatedListedAndUpdated()
        Dim lobjType As New BPTMC_Reservation_Master With {.ReservationName = "Garden", .ResShortName = "GDN"}
        ' CreateReservation answers the new key as an object. It answers Nothing when the name or
        ' short name is already taken.
        Dim llId As Long = CLng(lobjType.CreateReservation())
        Assert.True(llId > 0)
        Assert.Equal("GDN", lobjType.GetReservation(llId).Rows(0)("ResShortName"))
        ' "gar%" matches "Garden", so the name filter is a LIKE pattern that ignores case.
        Assert.Equal(1, lobjType.GetListOfReservation(psReservationName:="gar%").Rows.Count)

        lobjType.ReservationName = "Public Garden"
        lobjType.UpdateReservation()
        ' A VErr of Nothing means the update was accepted.
        Assert.Null(lobjType.VErr)
        Assert.Equal("Public Garden", lobjType.GetReservation(llId).Rows(0)("Reservation_Name"))
    End Sub

    <Fact>
    Public Sub DuplicateNameOrShortNameIsRefused()
        Dim lobjGarden As BPTMC_Reservation_Master = AddType("Garden", "GDN")
        Dim lobjSchool As BPTMC_Reservation_Master = AddType("School", "SCH")

        Dim lobjCopy As New BPTMC_Reservation_Master With {.ReservationName = "Garden", .ResShortName = "PG"}
        ' Name "Garden" is already used, so creation is refused even with a new short name. The
        ' result is Nothing and VErr is set.
        Assert.Null(lobjCopy.CreateReservation())
        Assert.NotNull(lobjCopy.VErr)
        lobjCopy = New BPTMC_Reservation_Master With {.ReservationName = "Playground", .ResShortName = "GDN"}
        ' The same refusal applies when only the short name "GDN" repeats.
        Assert.Null(lobjCopy.CreateReservation())
        Assert.NotNull(lobjCopy.VErr)
        ' Neither refused copy was stored, so only Garden and School are listed.
        Assert.Equal(2, lobjCopy.GetListOfReservation().Rows.Count)

        ' A type may keep its own names; it may not take another's.
        lobjGarden.UpdateReservation()
        Assert.Null(lobjGarden.VErr)
        lobjSchool.ResShortName = "GDN"
        ' School would take Garden's short name. The update is refused, and the stored row keeps
        ' "SCH" even though the object now holds "GDN".
        lobjSchool.UpdateReservation()
        Assert.NotNull(lobjSchool.VErr)
        Assert.Equal("SCH", lobjSchool.GetReservation(lobjSchool.ResId).Rows(0)("ResShortName"))
    End Sub

    <Fact>
    Public Sub ReservedPlotIsCreatedLoadedUpdatedAndListed()
        ' The type must exist first, because each plot refers to a type by its ResId.
        Dim liType As Long = AddType("Garden", "GDN").ResId
        Dim lobjDetail As BPTMC_Reservation_Detail = AddDetail(liType, "DP/12/A", 1500)
        ' Create fills ResId on the plot object.
        Assert.True(lobjDetail.ResId > 0)

        Dim lobjRead As New BPTMC_Reservation_Detail
        lobjRead.GetMyDetailByID(CInt(lobjDetail.ResId))
        Assert.Equal("DP/12/A", lobjRead.ReservationNo)
        Assert.Equal(#3/1/2024#, lobjRead.TDRDate)
        lobjRead.AreaUtilized = 400
        ' Update answers the key of the row it wrote.
        Assert.Equal(lobjDetail.ResId, CLng(lobjRead.Update()))

        Dim lobjList As DataTable = lobjRead.GetListOfReservationDetails(CInt(liType))
        Assert.Equal(1, lobjList.Rows.Count)
        Assert.Equal("Garden", lobjList.Rows(0)("Reservation_Name"))
        ' BalanceArea is the reserved area less the utilised area: 1500 − 400 = 1100.
        Assert.Equal(1100.0, CDbl(lobjList.Rows(0)("BalanceArea")))
        Assert.Equal(1, lobjRead.GetList("DP/12/A", psOwnerShip_Land:="Private").Rows.Count)
        Assert.Equal(1, lobjRead.GetListOfSurveyNo(CInt(liType), "DP/12/A", "Wakad").Rows.Count)
        Dim lobjByNo As New BPTMC_Reservation_Detail
        ' GetMyDetails finds the plot by its reservation number within org 2.
        lobjByNo.GetMyDetails("DP/12/A", 2)
        Assert.Equal(400.0, lobjByNo.AreaUtilized)
        ' A village name of 201 characters cannot be stored. Update then answers 0 rather than the
        ' key.
        lobjByNo.VillageName = New String("w"c, 201)
        Assert.Equal(0, CLng(lobjByNo.Update()))
    End Sub

    <Fact>
    Public Sub ListsFilterByTypeAndTdrNumbersComeNearestMatchFirst()
        Dim liGarden As Long = AddType("Garden", "GDN").ResId
        Dim liSchool As Long = AddType("School", "SCH").ResId
        AddDetail(liGarden, "DP/12/A", 1500)
        AddDetail(liSchool, "12-B", 800, 5)

        Dim lobjDetail As New BPTMC_Reservation_Detail
        ' With pbIsResTypeCheck False the type filter is ignored, and the School plot "12-B" lists
        ' first.
        Assert.Equal("12-B", lobjDetail.GetListOfReservationDetails(CInt(liGarden), pbIsResTypeCheck:=False).Rows(0)("Reservation_No"))
        ' Only the Garden plot is in sector 4; the School plot is in sector 5.
        Assert.Equal("DP/12/A", lobjDetail.GetListOfReservationDetails(piSector:=4).Rows(0)("Reservation_No"))
        Assert.Equal(2, lobjDetail.GetListOfReseDetailsID(piOrgID:=2).Rows.Count)

        ' Both reservation numbers contain "12". "12-B" starts with it, so it comes ahead of
        ' "DP/12/A".
        Dim lobjTdr As DataTable = lobjDetail.GetTDRNoDetails("12", 2)
        Assert.Equal(2, lobjTdr.Rows.Count)
        Assert.Equal("12-B", lobjTdr.Rows(0)("Reservation_No"))
        ' Neither plot belongs to org 3.
        Assert.Equal(0, lobjDetail.GetTDRNoDetails("12", 3).Rows.Count)
    End Sub

End Class
