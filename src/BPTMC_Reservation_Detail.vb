' Maps rows of the BP_Reservation_Details table to and from an object with one property per
' column. Read methods build SQL text, add one filter for each optional argument that is not at
' its unset value, and run it through clsDataAccessFunctions.GetData on TCDataSource. GetMyDetails
' and GetMyDetailByID copy the first matching row into the properties through Ini_Process, while
' the list methods return the DataTable. Create and Update write the properties back inside a
' transaction, so an edit is: load by id, change properties, then Update. Every public method
' except GetTDRNoDetails catches exceptions, logs them through ErrorLog and returns Nothing or 0
' instead of throwing.
Imports System.Data
Imports System.Data.SqlClient
Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions


Public Class BPTMC_Reservation_Detail
    ''' <summary>
    ''' Row key. It stays 0 until a load or Create sets it, and it is the only value Update's WHERE
    ''' clause uses.
    ''' </summary>
    Private mlReservationID As Long = 0
    Private mlReservation_Type As Long = 0
    Private msReservation_No As String
    ''' <summary>
    ''' Stored as a Byte, so Ini_Process's CType throws when Old_AcquiredArea holds a value outside
    ''' 0 to 255.
    ''' </summary>
    Private mbOldAcquiredArea As Byte = 0
    Private msVPNo As String
    Private mlSector As Long = 0
    Private msVillageName As String
    Private mdReservationArea As Double = 0
    Private msSNoHNo As String
    Private msOwnerShipLand As String
    Private msApprovingAuthority As String
    Private mbreserved_Plt_Status As Byte = 0
    Private msDevelopmentStatus As String
    Private msCRZ_Details As String
    Private msRemarks As String
    ''' <summary>
    ''' Backs the SNoDpRemarks property and the SNo_DP_Report column. Despite the property name it
    ''' holds a number, not text.
    ''' </summary>
    Private mlSNoDPReport As Long = 0
    Private mdMarketValue As Double = 0
    Private mdSiteAreaSurrendered As Double = 0
    ''' <summary>
    ''' Has no initialiser, so an object whose TDRDate was never loaded or set writes the default
    ''' DateTime value in Create and Update.
    ''' </summary>
    Private mdtTDRDate As DateTime
    Private mdAreaUtilized As Double
    ''' <summary>
    ''' Written by Create and filled by Ini_Process, but Update's SET list leaves it out. It is 0 if
    ''' never set.
    ''' </summary>
    Private miOrgID As Integer
#Region "Public Properties"
    Public Property OrgID() As Integer
        Get
            Return miOrgID
        End Get
        Set(ByVal Value As Integer)
            miOrgID = Value
        End Set
    End Property

    Public Property ResId() As Long
        Get
            Return mlReservationID
        End Get
        Set(ByVal Value As Long)
            mlReservationID = Value
        End Set
    End Property
    Public Property ReservationType() As Long
        Get
            Return mlReservation_Type
        End Get
        Set(ByVal Value As Long)
            mlReservation_Type = Value
        End Set
    End Property
    Public Property ReservationNo() As String
        Get
            Return msReservation_No
        End Get
        Set(ByVal Value As String)
            msReservation_No = Value
        End Set
    End Property
    Public Property OldAcquiredArea() As Byte
        Get
            Return mbOldAcquiredArea
        End Get
        Set(ByVal Value As Byte)
            mbOldAcquiredArea = Value
        End Set
    End Property
    Public Property VPNo() As String
        Get
            Return msVPNo
        End Get
        Set(ByVal Value As String)
            msVPNo = Value
        End Set
    End Property
    Public Property Sector() As Long
        Get
            Return mlSector
        End Get
        Set(ByVal Value As Long)
            mlSector = Value
        End Set
    End Property
    Public Property VillageName() As String
        Get
            Return msVillageName
        End Get
        Set(ByVal Value As String)
            msVillageName = Value
        End Set
    End Property
    Public Property ReservationArea() As Double
        Get
            Return mdReservationArea
        End Get
        Set(ByVal Value As Double)
            mdReservationArea = Value
        End Set
    End Property
    Public Property SNo_HNo() As String
        Get
            Return msSNoHNo
        End Get
        Set(ByVal Value As String)
            msSNoHNo = Value
        End Set
    End Property
    Public Property OwnerShip_Land() As String
        Get
            Return msOwnerShipLand
        End Get
        Set(ByVal Value As String)
            msOwnerShipLand = Value
        End Set
    End Property
    Public Property ApprovingAuthority() As String
        Get
            Return msApprovingAuthority
        End Get
        Set(ByVal Value As String)
            msApprovingAuthority = Value
        End Set
    End Property
    ''' <summary>
    ''' Members take the default values 0 and 1. Nothing in this class converts between this enum
    ''' and the Byte ReservedPlotStatus, so callers must cast themselves.
    ''' </summary>
    Public Enum StatusOfReservedPlot
        Priority
        NonPriority
    End Enum
    ''' <summary>
    ''' Holds the Res_Plot_Status value, which GetListOfReservationDetails filters on through
    ''' piReservedPlotPriority.
    ''' </summary>
    Public Property ReservedPlotStatus() As Byte
        Get
            Return mbreserved_Plt_Status
        End Get
        Set(ByVal Value As Byte)
            mbreserved_Plt_Status = Value
        End Set
    End Property
    Public Property DevelopmentStatus() As String
        Get
            Return msDevelopmentStatus
        End Get
        Set(ByVal Value As String)
            msDevelopmentStatus = Value
        End Set
    End Property
    Public Property CRZDetails() As String
        Get
            Return msCRZ_Details
        End Get
        Set(ByVal Value As String)
            msCRZ_Details = Value
        End Set
    End Property
    Public Property Remarks() As String
        Get
            Return msRemarks
        End Get
        Set(ByVal Value As String)
            msRemarks = Value
        End Set
    End Property
    Public Property SNoDpRemarks() As Long
        Get
            Return mlSNoDPReport
        End Get
        Set(ByVal Value As Long)
            mlSNoDPReport = Value
        End Set
    End Property
    Public Property MarketValue() As Double
        Get
            Return mdMarketValue
        End Get
        Set(ByVal Value As Double)
            mdMarketValue = Value
        End Set
    End Property
    Public Property SiteAreaSurrendered() As Double
        Get
            Return mdSiteAreaSurrendered
        End Get
        Set(ByVal Value As Double)
            mdSiteAreaSurrendered = Value
        End Set
    End Property
    Public Property TDRDate() As DateTime
        Get
            Return mdtTDRDate
        End Get
        Set(ByVal Value As DateTime)
            mdtTDRDate = Value
        End Set
    End Property

    Public Property AreaUtilized() As Double
        Get
            Return mdAreaUtilized
        End Get
        Set(ByVal Value As Double)
            mdAreaUtilized = Value
        End Set
    End Property

#End Region

#Region "GetReservationDetailsDataTable"
    ''' <summary>
    ''' Returns every column of the matching rows without touching this object's properties. On an
    ''' exception it logs and falls out of the function, so the caller gets Nothing.
    ''' </summary>
    Public Function GetReservationDetails(ByVal piResID As Integer, Optional ByVal piOrgID As Integer = -1) As DataTable
        Dim lodt As DataTable
        Try
            Dim lsSQL As String
            Dim ds As DataSet
            lsSQL = " SELECT * from BP_Reservation_Details where ReservationID = " & piResID
            ' Org convention shared by every reader here: the default -1, and also 0, add no org
            ' filter; only a positive id narrows the rows.
            If piOrgID > 0 Then
                lsSQL = lsSQL & " AND OrgID=" & piOrgID
            End If
            ds = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            lodt = ds.Tables(0)
            ' The Return value is taken before the Finally runs, so clearing lodt there does not
            ' affect what the caller receives.
            Return lodt
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_Reservation_Details", "GetReservationDetails", ex.Message)

        Finally
            lodt = Nothing
        End Try
    End Function
#End Region

#Region "GetMyDetails"
    ''' <summary>
    ''' Fills this object's properties from the first row whose Reservation_No equals the argument;
    ''' single quotes are doubled before being embedded. The function itself assigns no return
    ''' value, so callers read the properties afterwards.
    ''' </summary>
    Public Function GetMyDetails(ByVal psReservationNo As String, Optional ByVal piOrgID As Integer = -1)
        Dim lodt As DataTable
        Try
            Dim lsSQL As String
            lsSQL = " SELECT ReservationID,Reservation_Type,Reservation_No,Old_AcquiredArea,VPNO,SectorNo,VillageName, " & _
                    " Reservation_Area,S_No_H_No,OwnerShip_Land,App_Authority,Res_Plot_Status,Development_Status, " & _
                    " CRZ_Details,Remarks,SNo_DP_Report,MarketValue,TDRDate,SiteAreaSurrendered, AreaUtilized,OrgID  From BP_Reservation_Details Where Reservation_No='" & Replace(psReservationNo, "'", "''") & "'"
            If piOrgID > 0 Then
                lsSQL = lsSQL & " AND OrgID=" & piOrgID
            End If
            lodt = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            ' With no match the properties keep whatever values they held before the call. With
            ' several matches only the first row is copied.
            If lodt.Rows.Count > 0 Then
                Ini_Process(lodt.Rows(0))
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_Reservation_Details", "GetMyDetails", ex.Message)
        Finally
            lodt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same as GetMyDetails but keyed on ReservationID. This is the usual way to set ResId before
    ''' calling Update.
    ''' </summary>
    Public Function GetMyDetailByID(ByVal ReservationID As Integer, Optional ByVal piOrgID As Integer = -1)
        Dim lodt As DataTable
        Try
            Dim lsSQL As String
            lsSQL = " SELECT ReservationID,Reservation_Type,Reservation_No,Old_AcquiredArea,VPNO,SectorNo,VillageName, " & _
                    " Reservation_Area,S_No_H_No,OwnerShip_Land,App_Authority,Res_Plot_Status,Development_Status, " & _
                    " CRZ_Details,Remarks,SNo_DP_Report,MarketValue,TDRDate,SiteAreaSurrendered, AreaUtilized,OrgID  From BP_Reservation_Details Where ReservationID=" & ReservationID
            If piOrgID > 0 Then
                lsSQL = lsSQL & " AND OrgID=" & piOrgID
            End If
            lodt = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            If lodt.Rows.Count > 0 Then
                Ini_Process(lodt.Rows(0))
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_Reservation_Details", "GetMyDetails", ex.Message)
        Finally
            lodt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reservation_No is always filtered. Ownership, id and org are added only when given, for
    ''' example ("R-1", -1, "", 5) yields only the Reservation_No and OrgID=5 conditions.
    ''' </summary>
    Public Function GetList(ByVal psReservation_No As String, Optional ByVal piReservationID As Integer = -1, Optional ByVal psOwnerShip_Land As String = "", Optional ByVal piOrgID As Integer = -1) As DataTable
        Dim lodt As DataTable
        Try
            Dim lsSQL As String
            lsSQL = " SELECT ReservationID,Reservation_Type,Reservation_No,Old_AcquiredArea,VPNO,SectorNo,VillageName, " & _
                    " Reservation_Area,S_No_H_No,OwnerShip_Land,App_Authority,Res_Plot_Status,Development_Status, " & _
                    " CRZ_Details,Remarks,SNo_DP_Report,MarketValue,TDRDate,SiteAreaSurrendered, AreaUtilized,OrgID  From BP_Reservation_Details Where Reservation_No='" & Replace(psReservation_No, "'", "''") & "'"
            If psOwnerShip_Land <> "" Then
                lsSQL = lsSQL & " AND OwnerShip_Land=" & clsFunctions.GetQuote(psOwnerShip_Land, False)
            End If
            If piReservationID > 0 Then
                lsSQL = lsSQL & " AND ReservationID=" & piReservationID
            End If
            If piOrgID > 0 Then
                lsSQL = lsSQL & " AND OrgID=" & piOrgID
            End If
            lodt = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return lodt
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_Reservation_Details", "GetMyDetails", ex.Message)
        Finally
            lodt = Nothing
        End Try
    End Function
#End Region

#Region "Initialize Members of Class"
    ''' <summary>
    ''' Copies one row into the properties in column order. CType throws on a DBNull column; the
    ''' properties assigned before that column keep their new values and the later ones keep their
    ''' old ones. The row must contain every column named here, which the SELECT lists in
    ''' GetMyDetails and GetMyDetailByID provide.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        ResId = CType(pyDataRow.Item("ReservationID"), Long)
        ReservationType = CType(pyDataRow.Item("Reservation_Type"), Long)
        ReservationNo = CType(pyDataRow.Item("Reservation_No"), String)
        OldAcquiredArea = CType(pyDataRow.Item("Old_AcquiredArea"), Byte)
        VPNo = CType(pyDataRow.Item("VPNO"), String)
        Sector = CType(pyDataRow.Item("SectorNo"), Long)
        VillageName = CType(pyDataRow.Item("VillageName"), String)
        ReservationArea = CType(pyDataRow.Item("Reservation_Area"), Double)
        SNo_HNo = CType(pyDataRow.Item("S_No_H_No"), String)
        OwnerShip_Land = CType(pyDataRow.Item("OwnerShip_Land"), String)
        ApprovingAuthority = CType(pyDataRow.Item("App_Authority"), String)
        ReservedPlotStatus = CType(pyDataRow.Item("Res_Plot_Status"), Byte)
        DevelopmentStatus = CType(pyDataRow.Item("Development_Status"), String)
        CRZDetails = CType(pyDataRow.Item("CRZ_Details"), String)
        Remarks = CType(pyDataRow.Item("Remarks"), String)
        SNoDpRemarks = CType(pyDataRow.Item("SNo_DP_Report"), Long)
        MarketValue = CType(pyDataRow.Item("MarketValue"), Double)
        ' A null TDRDate throws here, before SiteAreaSurrendered, AreaUtilized and OrgID are
        ' copied.
        TDRDate = CType(pyDataRow.Item("TDRDate"), DateTime)
        SiteAreaSurrendered = CType(pyDataRow.Item("SiteAreaSurrendered"), Double)
        AreaUtilized = CType(pyDataRow.Item("AreaUtilized"), Double)
        OrgID = CType(pyDataRow.Item("OrgID"), Integer)
    End Sub
#End Region

#Region "GetListofReservationDetails DataTable"
    ''' <summary>
    ''' Joins each detail row to its master row in BPMST_reservation to add Reservation_Name. Detail
    ''' rows whose Reservation_Type has no master row are dropped by the inner join.
    ''' </summary>
    Public Function GetListOfReseDetailsID(Optional ByVal piResID As Integer = -1, Optional ByVal iFlag As Int16 = -1, Optional ByVal piOrgID As Integer = -1) As DataTable
        Dim lodt As DataTable
        Try
            Dim lsSQL As String

            lsSQL = " Select Reservation_Type,Reservation_Name,SectorNo,Reservation_No,ReservationID,SNo_DP_Report,S_No_H_No," & _
                    " Reservation_Area,OwnerShip_Land,Res_Plot_Status,Development_Status,VillageName, MarketValue, SiteAreaSurrendered, TDRDate, AreaUtilized,OrgID From BP_Reservation_Details AS BPRD "
            ' The fixed 1=1 lets each optional filter below be appended with a leading And,
            ' whether or not an earlier filter was added.
            lsSQL = lsSQL & " Inner Join BPMST_reservation as BR on BPRD.Reservation_Type = BR.ID where 1=1 "
            ' Unlike the org filter, any value other than -1 is applied, so passing 0 searches for
            ' ReservationID 0.
            If piResID <> -1 Then
                lsSQL = lsSQL & " And ReservationID = " & piResID
            End If
            If iFlag <> -1 Then
                lsSQL = lsSQL & " And Flag = " & iFlag
            End If
            If piOrgID > 0 Then
                ' Qualified with the BPRD alias so the org filter applies to the detail table's
                ' OrgID column.
                lsSQL = lsSQL & " AND BPRD.OrgID=" & piOrgID
            End If
            lodt = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return lodt
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_Reservation_Details", "GetListOfReseDetailsID", ex.Message)
        Finally
            lodt = Nothing
        End Try
    End Function
#End Region

#Region "GetListofReservationDetails DataTable"
    ''' <summary>
    ''' Lists reservation details joined to their type names, with optional type, sector, plot
    ''' status, flag and org filters.
    ''' </summary>
    Public Function GetListOfReservationDetails(Optional ByVal piReservationType As Integer = -1, Optional ByVal piSector As Integer = -1, _
                        Optional ByVal piReservedPlotPriority As Integer = -1, Optional ByVal pbIsResTypeCheck As Boolean = True, Optional ByVal iFlag As Int16 = -1, Optional ByVal piOrgID As Integer = -1) As DataTable
        Dim lodt As DataTable
        Try
            Dim lsSQL As String
            ' BalanceArea is computed by the database per row, for example Reservation_Area 500
            ' minus AreaUtilized 120 gives 380; in SQL a null in either column makes the result
            ' null.
            lsSQL = " Select Reservation_Type,Reservation_Name,VPNO, SectorNo,Reservation_No,ReservationID,SNo_DP_Report,S_No_H_No," & _
                  " Reservation_Area,OwnerShip_Land,Res_Plot_Status,Development_Status,VillageName,CRZ_Details, MarketValue,SiteAreaSurrendered, TDRDate, App_Authority, AreaUtilized, OrgID,(Reservation_Area-AreaUtilized) as BalanceArea From BP_Reservation_Details AS BPRD "
            lsSQL = lsSQL & " Inner Join BPMST_reservation as BR on BPRD.Reservation_Type = BR.ID where 1=1 "
            ' pbIsResTypeCheck chooses between equality and exclusion, for example type 3 with
            ' False adds "Reservation_Type <> 3" and returns every other type. With the type left
            ' at -1, neither condition is added.
            If pbIsResTypeCheck = True Then
                If piReservationType <> -1 Then
                    lsSQL = lsSQL & " And Reservation_Type = " & piReservationType
                End If
            Else
                If piReservationType <> -1 Then
                    lsSQL = lsSQL & " And Reservation_Type <> " & piReservationType
                End If
            End If
            If piSector <> -1 Then
                lsSQL = lsSQL & " And SectorNo = " & piSector
            End If
            ' Compared with Res_Plot_Status, so passing CInt(StatusOfReservedPlot.NonPriority)
            ' filters on 1.
            If piReservedPlotPriority <> -1 Then
                lsSQL = lsSQL & " And Res_Plot_Status = " & piReservedPlotPriority
            End If
            If iFlag <> -1 Then
                lsSQL = lsSQL & " And Flag = " & iFlag
            End If
            If piOrgID > 0 Then
                lsSQL = lsSQL & " AND BPRD.OrgID=" & piOrgID
            End If
            lodt = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return lodt
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_Reservation_Details", "GetListOfReservationDetails", ex.Message)
        Finally
            lodt = Nothing
        End Try
    End Function
#End Region

#Region "Create"
    ''' <summary>
    ''' Inserts the current property values as a new row; ReservationID itself is not in the column
    ''' list. OrgID and the other fields must be set first, because unset numbers go in as 0.
    ''' </summary>
    Public Function Create()
        Try
            Dim lbStatus As Boolean
            Dim lsSQL As String
            ' The insert runs between BeginTrans and CommitTrans, so an exception reaches the
            ' Catch, which rolls back and returns 0.
            lbStatus = BeginTrans("DataSource")
            lsSQL = "INSERT INTO BP_Reservation_Details(Reservation_Type,Reservation_No,Old_AcquiredArea,VPNo,SectorNo," & _
                    "VillageName,Reservation_Area,S_No_H_No,OwnerShip_Land,App_Authority,Res_Plot_Status, " & _
                    "Development_Status,CRZ_Details,Remarks,SNo_DP_Report, MarketValue, SiteAreaSurrendered, TDRDate, AreaUtilized,OrgID)" & vbCrLf & _
                    "VALUES(" & mlReservation_Type & "," & GetQuote(msReservation_No, False) & "," & mbOldAcquiredArea & "," & GetQuote(msVPNo, False) & "," & _
                    mlSector & "," & GetQuote(msVillageName, False) & "," & mdReservationArea & "," & GetQuote(msSNoHNo, False) & "," & _
                    GetQuote(OwnerShip_Land, False) & "," & GetQuote(msApprovingAuthority, False) & "," & mbreserved_Plt_Status & "," & _
                    GetQuote(msDevelopmentStatus, False) & "," & GetQuote(msCRZ_Details, False) & "," & GetQuote(msRemarks, False) & "," & _
                    IIf(mlSNoDPReport <> 0, mlSNoDPReport, 0) & "," & mdMarketValue & "," & mdSiteAreaSurrendered & "," & GetQuote(mdtTDRDate, False) & "," & _
                    mdAreaUtilized & "," & OrgID & ") " & vbCrLf

            ' The value AddData returns is kept in mlReservationID as well as returned, so a later
            ' Update on the same object targets this row.
            mlReservationID = AddData(lsSQL, "BP_Reservation_Details", "TCDataSource", Nothing)
            CommitTrans(True, "DataSource")
            Return mlReservationID
        Catch ex As Exception
            ' Rollback comes before logging, and 0 is the failure signal callers must check,
            ' because a failed Create does not throw.
            RollBackTrans(True, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_Reservation_Details", "Create", ex.Message)
            Return 0
        Finally
        End Try
    End Function
#End Region

#Region "Update"
    ''' <summary>
    ''' Every column is written except ReservationID and OrgID, so a record's org is never changed
    ''' here. ResId must be set first, for example by GetMyDetailByID, or the WHERE matches only a
    ''' row whose id is 0. Returns the id when saved; if anything throws, the work is rolled back and
    ''' 0 is returned, as in Create.
    ''' </summary>
    Public Function Update()
        Try
            Dim lbStatus As Boolean
            Dim lsSQL As String
            ' Same transaction pattern as Create: commit only after UpdateData returns, roll back
            ' and return 0 on any exception.
            lbStatus = BeginTrans("DataSource")
            lsSQL = "UPDATE BP_Reservation_Details SET "
            lsSQL = lsSQL & " Reservation_Type = " & mlReservation_Type & _
                            "," & vbCrLf & " Reservation_No = " & GetQuote(msReservation_No, False) & _
                            "," & vbCrLf & " Old_AcquiredArea = " & mbOldAcquiredArea & _
                            "," & vbCrLf & " VPNo = " & GetQuote(msVPNo, False) & _
                            "," & vbCrLf & " SectorNo = " & mlSector & _
                            "," & vbCrLf & " VillageName = " & GetQuote(msVillageName, False) & _
                            "," & vbCrLf & " Reservation_Area = " & mdReservationArea & _
                            "," & vbCrLf & " S_No_H_No = " & GetQuote(msSNoHNo, False) & _
                            "," & vbCrLf & " OwnerShip_Land = " & GetQuote(msOwnerShipLand, False) & _
                            "," & vbCrLf & " App_Authority = " & GetQuote(msApprovingAuthority, False) & _
                            "," & vbCrLf & " Res_Plot_Status = " & mbreserved_Plt_Status & _
                            "," & vbCrLf & " Development_Status = " & GetQuote(msDevelopmentStatus, False) & _
                            "," & vbCrLf & " CRZ_Details = " & GetQuote(msCRZ_Details, False) & _
                            "," & vbCrLf & " Remarks = " & GetQuote(msRemarks, False) & _
                            "," & vbCrLf & " MarketValue = " & mdMarketValue & _
                            "," & vbCrLf & " SiteAreaSurrendered = " & mdSiteAreaSurrendered & _
                            "," & vbCrLf & " TDRDate = " & GetQuote(mdtTDRDate, False) & _
                            "," & vbCrLf & " AreaUtilized = " & mdAreaUtilized & _
                            "," & vbCrLf & " SNo_DP_Report = " & mlSNoDPReport
            lsSQL = lsSQL & " WHERE ReservationID = " & mlReservationID

            UpdateData(lsSQL, "TCDataSource", Nothing)
            ' Reached only when UpdateData did not throw; the returned id is simply the one the
            ' object already held.
            CommitTrans(True, "DataSource")
            Return mlReservationID
        Catch ex As Exception
            RollBackTrans(True, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_Reservation_Details", "Update", ex.Message)
            Return 0
        Finally
        End Try
    End Function
#End Region

#Region "GET TDR NO DETAILS"
    ''' <summary>
    ''' Finds reservation numbers in one org that contain the search text. This method has no Catch,
    ''' so database errors reach the caller instead of being logged.
    ''' </summary>
    Public Function GetTDRNoDetails(ByVal psReservationNo As String, ByVal piOrgId As Integer) As DataTable
        Dim lotbl As DataTable = Nothing
        Try
            ' LIKE with % on both sides matches the text anywhere; a % or _ typed by the user also
            ' acts as a wildcard. PATINDEX orders by where the text first appears, so searching
            ' "12" puts "12-A" (position 1) before "A-12" (position 3). An empty search matches
            ' every non-null number in the org.
            Dim lsSQL As String = "SELECT Reservation_No " & vbCrLf & _
                                  "FROM BP_Reservation_Details " & vbCrLf & _
                                  "WHERE OrgID = " & piOrgId & " AND CAST(Reservation_No AS NVARCHAR(MAX)) LIKE '%" & Replace(psReservationNo, "'", "''") & "%' " & vbCrLf & _
                                  "ORDER BY PATINDEX('%" & Replace(psReservationNo, "'", "''") & "%', Reservation_No) " & vbCrLf

            lotbl = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
        Finally
            'No need to finalize
        End Try
        ' Reached only when GetData succeeded, so the result is the query's table, which may have
        ' zero rows.
        Return lotbl
    End Function
#End Region

#Region " Fill SurveyNo"

    ''' <summary>
    ''' Reads detail rows without the master join, so no Reservation_Name is returned and rows with
    ''' an unknown type are still included. Empty strings and -1 mean "no filter" for their
    ''' arguments.
    ''' </summary>
    Public Function GetListOfSurveyNo(Optional ByVal piReservationType As Integer = -1, _
            Optional ByVal psSurveyNo As String = "", Optional ByVal psVillageName As String = "", Optional ByVal iFlag As Int16 = -1, Optional ByVal piOrgID As Integer = -1) As DataTable
        Dim lodt As DataTable
        Try

            Dim lsSQL As String

            lsSQL = " Select Reservation_Type, SectorNo,Reservation_No,ReservationID,SNo_DP_Report,S_No_H_No," & _
                  " Reservation_Area,OwnerShip_Land,Res_Plot_Status,Development_Status,VillageName,CRZ_Details, MarketValue, SiteAreaSurrendered, TDRDate,  AreaUtilized,OrgID  " & _
                  " From BP_Reservation_Details Where 1=1 "

            If piReservationType <> -1 Then
                lsSQL = lsSQL & " And Reservation_Type = " & piReservationType
            End If
            ' psSurveyNo is matched against Reservation_No, not against S_No_H_No, and must equal
            ' it exactly.
            If psSurveyNo <> "" Then
                lsSQL = lsSQL & " And Reservation_No = " & clsFunctions.GetQuote(psSurveyNo, False)
            End If
            If psVillageName <> "" Then
                lsSQL = lsSQL & " And VillageName = " & clsFunctions.GetQuote(psVillageName, False)
            End If
            If iFlag <> -1 Then
                lsSQL = lsSQL & " And Flag = " & iFlag
            End If
            If piOrgID > 0 Then
                lsSQL = lsSQL & " AND OrgID=" & piOrgID
            End If
            lodt = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)

            Return lodt
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_Reservation_Details", "GetListOfSurveyNo", ex.Message)
        Finally
            lodt = Nothing
        End Try

    End Function

#End Region

End Class
