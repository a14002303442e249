' Holds the GIS attributes of one proposal's plot as public fields, loads them from
' B_ProjectPlotGISInfo and deletes them by proposal. GetGISDetails runs the query, takes the first
' matching row and hands it to Ini_Process, which copies each selected column into the field of
' the same name, so callers then read the fields. Delete removes the proposal's rows inside a
' transaction on TCDataSource. Both methods log failures through clsFunctions.ErrorLog and return
' without rethrowing.
Imports RALNETEC.DataAccess
Imports RALNETEC.Utility

Public Class B_ProjectPlotGISInfo
    Public ID As Int32
    Public ProposalId As Int32
    Public Zone As String
    Public ward As String
    Public village As String
    Public villageCode As String
    Public airportBoundary As String
    Public crz As String
    Public ctsFp As String
    Public ctsNo As String
    Public dpRoads As String
    Public dpZones As String
    Public existingRoads As String
    Public forest As String
    Public heightRestriction As String
    Public heritage As String
    Public highTensionLine As String
    Public highways As String
    Public layoutName As String
    Public zalromex As String
    Public mmrda As String
    Public modification As String
    Public nallas As String
    Public pipeLine As String
    Public precinct As String
    Public railRoads As String
    Public realignment As String
    Public relocation As String
    Public reservation As String
    Public tpsName As String
    Public planPDF As String
    Public heritageGrade As String
    Public landlockedPlan As String
    Public coordinates As String
    Public reservationAffect As String
    Public reservationAbut As String
    Public designationAffect As String
    Public designationAbut As String
    Public demarcation As String
    Public withinCemetry As String
    Public withinZonalSeparation As String
    Public dcrNoPrecinct As String
    Public amalgamation As String
    Public setback As String
    Public militarySignalZone As String
    Public signalZoneDistance As String
    Public sheetNumber As String
    Public barcBoundary As String
    ''' <summary>
    ''' VillageId, WardId and ZoneId are not columns of the table; GetGISDetails derives them from
    ''' the location hierarchy and they hold "0" when a level is missing.
    ''' </summary>
    Public VillageId As String
    Public WardId As String
    Public ZoneId As String
    Public PhysicalPath As String
    ''' <summary>
    ''' The proposal id is only concatenated into the SQL text. No return value is set, so the
    ''' result is Nothing and the loaded data is read from the fields.
    ''' </summary>
    Public Function GetGISDetails(ByVal piProposalId As Int64)
        Dim lsSql As String
        Dim lyDataTable As DataTable
        Try
            lsSql = "SELECT ID , ProposalId , Zone , ward , village , villageCode, airportBoundary, crz, ctsFp, ctsNo,dpRoads, dpZones, existingRoads, forest, heightRestriction, heritage, highTensionLine, highways, layoutName, zalromex, mmrda, modification, nallas, pipeLine, precinct, railRoads,realignment, relocation, reservation, tpsName, planPDF, heritageGrade, landlockedPlan, coordinates, reservationAffect, reservationAbut, designationAffect, designationAbut,demarcation, withinCemetry, withinZonalSeparation, dcrNoPrecinct, amalgamation, setback, militarySignalZone, signalZoneDistance, sheetNumber, barcBoundary, Isnull(RL.LocationId,0) as VillageId, Isnull(RL2.LocationId,0) as ZoneId,Isnull(RL1.LocationId,0)as WardId, B.PhysicalPath From B_ProjectPlotGISInfo B "
            ' The joins climb the location tree: RL is the location whose OfficeCode equals
            ' villageCode, RL1 is its parent and RL2 the parent of RL1. Outer joins keep the plot
            ' row when a level is absent and Isnull turns that level into 0, e.g. an unmatched
            ' village code gives VillageId, WardId and ZoneId all 0.
            lsSql = lsSql & "Left Outer Join Record$Location RL On RL.OfficeCode=B.villageCode Left Outer Join Record$Location RL1 On RL1.LocationId=RL.ParentLocationId "
            lsSql = lsSql & "Left Outer Join Record$Location RL2 On RL2.LocationId=RL1.ParentLocationId "
            lsSql = lsSql & "Where ProposalID=" & piProposalId
            lyDataTable = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing).Tables(0)
            ' Only the first row is used; with no rows the fields keep their earlier values.
            If lyDataTable.Rows.Count > 0 Then
                Ini_Process(lyDataTable.Rows(0))
            End If
        Catch ex As Exception
            ' Any failure ends here and is only logged, including a conversion failure inside
            ' Ini_Process, after which fields set before the failing column keep their new values.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProjectPlotGISInfo", "B_ProjectPlotGISInfo", ex.Message)
        Finally
            lsSql = Nothing
            lyDataTable = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Columns are read by name, so each name here must appear in the SELECT list. A database null
    ''' raises a conversion exception instead of becoming Nothing.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        ID = pyDataRow("ID")
        ProposalId = pyDataRow("ProposalId")
        Zone = pyDataRow("Zone")
        ward = pyDataRow("ward")
        village = pyDataRow("village")
        villageCode = pyDataRow("villageCode")
        airportBoundary = pyDataRow("airportBoundary")
        crz = pyDataRow("crz")
        ctsFp = pyDataRow("ctsFp")
        ctsNo = pyDataRow("ctsNo")
        dpRoads = pyDataRow("dpRoads")
        dpZones = pyDataRow("dpZones")
        existingRoads = pyDataRow("existingRoads")
        forest = pyDataRow("forest")
        heightRestriction = pyDataRow("heightRestriction")
        heritage = pyDataRow("heritage")
        highTensionLine = pyDataRow("highTensionLine")
        highways = pyDataRow("highways")
        layoutName = pyDataRow("layoutName")
        zalromex = pyDataRow("zalromex")
        mmrda = pyDataRow("mmrda")
        modification = pyDataRow("modification")
        nallas = pyDataRow("nallas")
        pipeLine = pyDataRow("pipeLine")
        precinct = pyDataRow("precinct")
        railRoads = pyDataRow("railRoads")
        realignment = pyDataRow("realignment")
        relocation = pyDataRow("relocation")
        reservation = pyDataRow("reservation")
        tpsName = pyDataRow("tpsName")
        planPDF = pyDataRow("planPDF")
        heritageGrade = pyDataRow("heritageGrade")
        landlockedPlan = pyDataRow("landlockedPlan")
        coordinates = pyDataRow("coordinates")
        reservationAffect = pyDataRow("reservationAffect")
        reservationAbut = pyDataRow("reservationAbut")
        designationAffect = pyDataRow("designationAffect")
        designationAbut = pyDataRow("designationAbut")
        demarcation = pyDataRow("demarcation")
        withinCemetry = pyDataRow("withinCemetry")
        withinZonalSeparation = pyDataRow("withinZonalSeparation")
        dcrNoPrecinct = pyDataRow("dcrNoPrecinct")
        amalgamation = pyDataRow("amalgamation")
        setback = pyDataRow("setback")
        militarySignalZone = pyDataRow("militarySignalZone")
        signalZoneDistance = pyDataRow("signalZoneDistance")
        sheetNumber = pyDataRow("sheetNumber")
        barcBoundary = pyDataRow("barcBoundary")
        VillageId = pyDataRow("VillageId")
        ZoneId = pyDataRow("ZoneId")
        WardId = pyDataRow("WardId")
        PhysicalPath = pyDataRow("PhysicalPath")
    End Sub
    Public Function Delete(ByVal piProposalId As Integer)
        Dim lbFlag As Boolean
        Dim lsSql As String
        Try
            ' lbFlag from BeginTrans goes unchanged to CommitTrans or RollBackTrans, so the same
            ' transaction is ended on either path.
            lbFlag = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' Removes every GIS row of the proposal, not a single ID.
            lsSql = " Delete From B_ProjectPlotGISInfo Where ProposalId = " & piProposalId
            clsDataAccessFunctions.DeleteData(lsSql.ToString, "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(lbFlag, "TCDataSource")

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectPlotGISInfo", "Delete", ex.Message)
            ' The exception is not rethrown, so a failed delete returns normally after rollback.
            clsDataAccessFunctions.RollBackTrans(lbFlag, "TCDataSource")
        Finally
            lsSql = Nothing
        End Try
    End Function
End Class
