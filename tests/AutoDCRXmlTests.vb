Imports System.IO
Imports System.Xml
Imports RALNETEC.DataAccess
Imports Xunit

''' <summary>
''' AutoDCR drawing-scrutiny XML read into DataTables and edited (clsXML, clsXML_Old), over the
''' MSXML2 stand-in, with the small drawings in tests/Data.
''' </summary>
Public Class AutoDCRXmlTests

    ''' <summary>
    ''' xUnit makes a new instance per test, so Mst_ProposalMaster is handed to Empty before each
    ''' one and GetEnumValues meets only the rows its own test inserts.
    ''' </summary>
    Public Sub New()
        Empty("Mst_ProposalMaster")
    End Sub

    ''' <summary>The path of a drawing in tests/Data, or of a fresh copy of it for a test that edits it.</summary>
    Private Shared Function DataFile(ByVal psName As String, Optional ByVal pbCopy As Boolean = False) As String
        ' The drawings are read from a Data folder under the test's base directory.
        Dim lsPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", psName)
        If Not pbCopy Then Return lsPath
        ' A test that saves gets its own copy in the temp folder under a new GUID name. The shared
        ' drawing is never changed, and File.Copy, which does not overwrite, never meets an
        ' existing file.
        Dim lsCopy As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        File.Copy(lsPath, lsCopy)
        Return lsCopy
    End Function

    ''' <summary>
    ''' Loaded opens the shared drawing itself, so it suits only tests that do not save.
    ''' </summary>
    Private Shared Function Loaded(ByVal psName As String) As clsXML
        Dim lobjXml As New clsXML
        lobjXml.XMLFilePath = DataFile(psName)
        lobjXml.LoadXML()
        Return lobjXml
    End Function

    <Fact>
    Public Sub XmlReadsDrawingAndSavesEdits()
        Dim lsPath As String = DataFile("AutoDCR.xml", True)
        Dim lobjXml As New clsXML
        lobjXml.XMLFilePath = lsPath
        lobjXml.LoadXML()
        Dim lvCount As Object = Nothing
        ' The count comes back through the Object argument, here 2, matching the two
        ' BUILDINGDETAILS rows; values stay text, so the plot area keeps its trailing zero as
        ' "1000.50".
        Dim lobjDataSet As DataSet = lobjXml.readReviseDetailsAutoDCR("AUTODCR", lvCount)
        Assert.Equal("1000.50", lobjDataSet.Tables("PLOTDETAILS").Rows(0)("GROSS_PLOT_AREA"))
        Assert.Equal(2, lvCount)
        Assert.Equal("Wing A", lobjDataSet.Tables("BUILDINGDETAILS").Rows(0)("NAME"))
        ' readDESCRETIONS returns a single table with one row per DISCRETION and every column as
        ' text.
        Dim lobjRemarks As DataTable = lobjXml.readDESCRETIONS("DISCRETIONS", lvCount)
        Assert.Equal(2, lvCount)
        Assert.Equal(New Object() {"D1", "Parking", "Car", "7", "Car spaces", "10", "12"}, lobjRemarks.Rows(0).ItemArray)
        Assert.Equal("0.0", lobjRemarks.Rows(1)("AUTODCRID"))
        ' An absent section name yields an empty table and sets the count to 0 rather than leaving
        ' the earlier 2.
        Assert.Equal(0, lobjXml.readDESCRETIONS("NODISCRETIONS", lvCount).Rows.Count)
        Assert.Equal(0, lvCount)
        ' addAttribute raises when its node is missing, whereas addNode under a missing parent
        ' answers False.
        Assert.ThrowsAny(Of Exception)(Sub() lobjXml.addAttribute("NOSUCHNODE", "Checked", "Y"))

        ' SaveXML writes to XMLFilePath, which here is the temp copy.
        lobjXml.addNode("ZONE", "R2", "PLOT_DETAILS")
        lobjXml.addNode("TDR_AREA", "12.5", "PLOT_DETAILS")
        lobjXml.RemoveNode("MEASURE_MAP")
        lobjXml.SaveXML()

        ' A second instance reads the saved file from disk, so the edits are checked as stored:
        ' ZONE and TDR_AREA carry the added text, and the removed MEASURE_MAP reads as the default
        ' "0".
        Dim lobjReloaded As New clsXML
        lobjReloaded.XMLFilePath = lsPath
        lobjReloaded.LoadXML()
        Dim lobjPlot As DataRow = lobjReloaded.readReviseDetailsAutoDCR("AUTODCR", lvCount).Tables("PLOTDETAILS").Rows(0)
        Assert.Equal(New Object() {"R2", "12.5", "0"}, {lobjPlot("ZONE"), lobjPlot("TDR_AREA"), lobjPlot("MEASURE_MAP")})
        File.Delete(lsPath)
    End Sub

    <Fact>
    Public Sub XmlOldReadsDrawingAndSavesEdits()
        Dim lsPath As String = DataFile("AutoDCR.xml", True)
        Dim lobjXml As New clsXML_Old
        lobjXml.XMLFilePath = lsPath
        lobjXml.LoadXML()
        Dim lvCount As Object = Nothing
        Dim lobjDataSet As DataSet = lobjXml.readReviseDetailsAutoDCR("AUTODCR", lvCount)
        Assert.Equal("7", lobjDataSet.Tables("PLOTDETAILS").Rows(0)("ADDITION_DP_ROAD"))
        Assert.Equal(2, lvCount)
        ' Row 1 also carries Wing A, because both rows are margin entries of the same building.
        Assert.Equal("Wing A", lobjDataSet.Tables("BUILDINGDETAILS").Rows(1)("NAME"))
        Assert.Equal(2, lobjXml.readDESCRETIONS("DISCRETIONS", lvCount).Rows.Count)
        Assert.Equal(0, lobjXml.readDESCRETIONS("NODISCRETIONS", lvCount).Rows.Count)
        Assert.Equal(0, lvCount)
        Assert.ThrowsAny(Of Exception)(Sub() lobjXml.addAttribute("NOSUCHNODE", "Checked", "Y"))

        ' clsXML_Old's addNode answers True when the parent exists and False when it does not.
        Assert.True(lobjXml.addNode("ZONE", "R2", "PLOT_DETAILS"))
        Assert.False(lobjXml.addNode("NOTE", "n1", "NOPARENT"))
        ' RECHARGING_PIT reads "2" in the unedited file, so "0" after reloading shows it was
        ' removed.
        lobjXml.RemoveNode("RECHARGING_PIT")
        ' With True as the fifth argument, the element for Scooter goes under the first
        ' DISCRETION. The next call passes the ID D2 and the root DISCRETIONS, so its NOTE lands
        ' in the DISCRETION whose ID is D2.
        lobjXml.addNode("REMARK", "checked", "DISCRETION", "Scooter", True)
        lobjXml.addNode("NOTE", "n1", "DISCRETION", "D2", False, "DISCRETIONS")
        Assert.True(lobjXml.SaveXML())

        Dim lobjReloaded As New clsXML_Old
        lobjReloaded.XMLFilePath = lsPath
        lobjReloaded.LoadXML()
        Dim lobjPlot As DataRow = lobjReloaded.readReviseDetailsAutoDCR("AUTODCR", lvCount).Tables("PLOTDETAILS").Rows(0)
        Assert.Equal(New Object() {"R2", "0"}, {lobjPlot("ZONE"), lobjPlot("RECHARGING_PIT")})
        ' The saved file is checked with System.Xml's own XmlDocument rather than the classes
        ' under test; the XPath union returns nodes in document order, which fixes the order of
        ' the expected array.
        Dim lobjDoc As New XmlDocument
        lobjDoc.Load(lsPath)
        Assert.Equal(New String() {"", "checked", "n1"}, lobjDoc.SelectNodes("//REMARK | //DISCRETION[@ID='D2']/NOTE").Cast(Of XmlNode).Select(Function(n) n.InnerText).ToArray())
        File.Delete(lsPath)
    End Sub

    ''' <summary>Missing tags default, DEDUCTION tags match in upper case only, one row per margin entry
    ''' with its building's values, a blank margin ID keeps the last one, a building whose
    ''' NO_OF_PWORK comes after its margins adds no row.</summary>
    <Fact>
    Public Sub ReviseDetailsMapPlotAndMarginRows()
        ' Nothing may be passed for the count when the caller has no use for it.
        Dim lobjDataSet As DataSet = Loaded("AutoDCR.xml").readReviseDetailsAutoDCR("AUTODCR", Nothing)
        Dim lobjPlot As DataRow = lobjDataSet.Tables("PLOTDETAILS").Rows(0)
        ' PLOT_STRUCTURE comes back as an empty string, while TDR_AREA comes back as "0";
        ' DEDUCTION_DP_ROAD and ADDITION_DP_ROAD carry their read values.
        Assert.Equal(New Object() {"", "0", "40", "0", "7", "2"}, {lobjPlot("PLOT_STRUCTURE"), lobjPlot("TDR_AREA"),
            lobjPlot("DEDUCTION_DP_ROAD"), lobjPlot("DEDUCTION_OPEN_SPACE_AREA"), lobjPlot("ADDITION_DP_ROAD"), lobjPlot("RECHARGING_PIT")})
        Dim lobjRows As DataRowCollection = lobjDataSet.Tables("BUILDINGDETAILS").Rows
        Assert.Equal(2, lobjRows.Count)
        ' The first row mixes the building's own values (FLOOR_NO, RESI_FSI, COMM_FSI) with those
        ' of its first margin entry (NAME_OF_PWORK, FRONT, REAR).
        Assert.Equal(New Object() {"M1", "4", "1.2", "0", "P1", "3", "1.5"}, {lobjRows(0)("ID"), lobjRows(0)("FLOOR_NO"),
            lobjRows(0)("RESI_FSI"), lobjRows(0)("COMM_FSI"), lobjRows(0)("NAME_OF_PWORK"), lobjRows(0)("FRONT"), lobjRows(0)("REAR")})
        ' FRONT is DBNull in the second margin row while SIDE1 reads 2, so margin columns do not
        ' get the defaults that building columns get.
        Assert.Equal(New Object() {"M1", "2", DBNull.Value}, {lobjRows(1)("ID"), lobjRows(1)("SIDE1"), lobjRows(1)("FRONT")})

        ' A second building that leaves out tags the first one gave gets the defaults.
        lobjRows = Loaded("AutoDCRBuildings.xml").readReviseDetailsAutoDCR("AUTODCR", Nothing).Tables("BUILDINGDETAILS").Rows
        Assert.Equal(New Object() {"M2", "Wing B", "1", "", "0", "0", "0", "", "4"}, {lobjRows(1)("ID"), lobjRows(1)("NAME"), lobjRows(1)("NO_OF_PWORK"),
            lobjRows(1)("FLOOR_NO"), lobjRows(1)("HEIGHT"), lobjRows(1)("RESI_FSI"), lobjRows(1)("NO_OF_TENEMNETS"), lobjRows(1)("BLDG_SUBUSE"), lobjRows(1)("FRONT")})
        ' clsXML_Old must give the same second-building row as clsXML.
        Dim lobjOld As New clsXML_Old
        lobjOld.XMLFilePath = DataFile("AutoDCRBuildings.xml")
        lobjOld.LoadXML()
        lobjRows = lobjOld.readReviseDetailsAutoDCR("AUTODCR", Nothing).Tables("BUILDINGDETAILS").Rows
        Assert.Equal(New Object() {"M2", "Wing B", "1", "", "0", "0", "0", "", "4"}, {lobjRows(1)("ID"), lobjRows(1)("NAME"), lobjRows(1)("NO_OF_PWORK"),
            lobjRows(1)("FLOOR_NO"), lobjRows(1)("HEIGHT"), lobjRows(1)("RESI_FSI"), lobjRows(1)("NO_OF_TENEMNETS"), lobjRows(1)("BLDG_SUBUSE"), lobjRows(1)("FRONT")})
    End Sub

    ''' <summary>Revise-case plot columns, a STAIRCASE of several children split per use, NO_OF_TENEMS
    ''' read as NO_OF_TENEMNETS, a building without NO_OF_PWORK adds no row.</summary>
    <Fact>
    Public Sub ReviseCaseDetailsMapBuildingsPerUse()
        ' readReviseCaseDetails reads the REVISECASE section; here GROSS_PLOT_AREA comes back as
        ' DBNull, while TOTAL_BUP_AREA and EXCESS_BALCONY read "0".
        Dim lobjDataSet As DataSet = Loaded("AutoDCRReviseCase.xml").readReviseCaseDetails("REVISECASE", Nothing)
        Dim lobjPlot As DataRow = lobjDataSet.Tables("PLOTDETAILS").Rows(0)
        Assert.Equal(New Object() {"RCC", "C2", "Flats", "30", DBNull.Value, "0", "0"}, {lobjPlot("BLDG_STRUCTURE"), lobjPlot("ZONE"),
            lobjPlot("BLDG_SUBUSE"), lobjPlot("DEDUCTION_AMENITY_AREA"), lobjPlot("GROSS_PLOT_AREA"), lobjPlot("TOTAL_BUP_AREA"), lobjPlot("EXCESS_BALCONY")})
        Dim lobjRows As DataRowCollection = lobjDataSet.Tables("BUILDINGDETAILS").Rows
        ' The STAIRCASE column itself stays DBNull once its children are split into RESI_STAIR 10
        ' and COMM_STAIR 6.
        Assert.Equal(New Object() {"M1", "High rise", "24", "10", "6", DBNull.Value, "Flats", "3"}, {lobjRows(0)("ID"), lobjRows(0)("BUILDINGTYPE"),
            lobjRows(0)("NO_OF_TENEMNETS"), lobjRows(0)("RESI_STAIR"), lobjRows(0)("COMM_STAIR"), lobjRows(0)("STAIRCASE"), lobjRows(0)("BLDG_SUBUSE"), lobjRows(0)("FRONT")})
        Assert.Equal(1, lobjRows.Count)

        ' A second building that leaves out tags the first one gave gets none of its values, and
        ' BLDG_SUBUSE falls back to the plot's.
        lobjRows = Loaded("AutoDCRBuildings.xml").readReviseCaseDetails("AUTODCR", Nothing).Tables("BUILDINGDETAILS").Rows
        Assert.Equal(New Object() {"Wing B", "1", DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, "Flats", "4"}, {lobjRows(1)("NAME"), lobjRows(1)("NO_OF_PWORK"),
            lobjRows(1)("FLOOR_NO"), lobjRows(1)("HEIGHT"), lobjRows(1)("RESI_FSI"), lobjRows(1)("NO_OF_TENEMNETS"), lobjRows(1)("BLDG_SUBUSE"), lobjRows(1)("FRONT")})
        Dim lobjOld As New clsXML_Old
        lobjOld.XMLFilePath = DataFile("AutoDCRBuildings.xml")
        lobjOld.LoadXML()
        ' clsXML_Old's revise-case reader must agree with clsXML on the second building.
        lobjRows = lobjOld.readReviseCaseDetails("AUTODCR", Nothing).Tables("BUILDINGDETAILS").Rows
        Assert.Equal(New Object() {"Wing B", "1", DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, "Flats", "4"}, {lobjRows(1)("NAME"), lobjRows(1)("NO_OF_PWORK"),
            lobjRows(1)("FLOOR_NO"), lobjRows(1)("HEIGHT"), lobjRows(1)("RESI_FSI"), lobjRows(1)("NO_OF_TENEMNETS"), lobjRows(1)("BLDG_SUBUSE"), lobjRows(1)("FRONT")})
    End Sub

    ''' <summary>Floor totals sum unit attributes by position, a comment after the units keeps them,
    ''' a zero NO_OF_PWORK skips a building, a parking floor gets a placeholder row, LORRETOR units get
    ''' TYPE codes by their group, the occupation readers count the rows they return.</summary>
    <Fact>
    Public Sub FloorReadersSumAndListUnits()
        Dim lobjXml As clsXML = Loaded("AutoDCRFloors.xml")
        Dim lvCount As Object = Nothing
        ' The count matches the two floor rows. The first is the parking floor, whose placeholder
        ' keeps its slab value of 3.5 and has a TOTALPROPAREA of "0".
        Dim lobjFloors As DataRowCollection = lobjXml.readBuildingDetails("PBUILDINGSTRUC", lvCount).Tables("BUILDINGFLOORDETAILS").Rows
        Assert.Equal(2, lvCount)
        Assert.Equal(New Object() {"A", "Stilt Parking", "3.5", "0"}, {lobjFloors(0)("BUILDINGNO"), lobjFloors(0)("FLOORNAME"),
            lobjFloors(0)("TotalSlab"), lobjFloors(0)("TOTALPROPAREA")})
        ' The second floor's totals are sums over its units, and TotBUA repeats TOTALBUAAREA, 157.
        Assert.Equal(New Object() {"145.5", "115", "157", "5", "12", "4", "1.5", "157"}, {lobjFloors(1)("TOTALPROPAREA"), lobjFloors(1)("TOTALCARPETAREA"),
            lobjFloors(1)("TOTALBUAAREA"), lobjFloors(1)("TOTALBALCONYAREA"), lobjFloors(1)("TotalStair"), lobjFloors(1)("TotalLift"), lobjFloors(1)("TotFSI"), lobjFloors(1)("TotBUA")})

        ' Each of the four units, the parking placeholder included, is a row, and the count equals
        ' the row total; the placeholder has no unit number and TYPE "0", while unit S1 has TYPE
        ' "2".
        Dim lobjUnits As DataRowCollection = lobjXml.readOccupationDetails("PBUILDINGSTRUC", lvCount).Tables("OCCUPATIONDETAILS").Rows
        Assert.Equal(4, lobjUnits.Count)
        Assert.Equal(4, lvCount)
        Assert.Equal(New Object() {"Tower A", "B1", "Stilt Parking", "", "0"}, {lobjUnits(0)("NAME"), lobjUnits(0)("BUILDNAME"),
            lobjUnits(0)("FLOORNAME"), lobjUnits(0)("NO"), lobjUnits(0)("TYPE")})
        Assert.Equal(New Object() {"S1", "20", "2"}, {lobjUnits(3)("NO"), lobjUnits(3)("NETPROPAREA"), lobjUnits(3)("TYPE")})

        ' The LORRETOR floor's TotalNoOFUnits of 3 matches the three unit rows read next.
        Dim lobjFloor As DataRow = lobjXml.readBuildingDetailsLORRETOR("LORRETOR", lvCount).Tables(0).Rows(0)
        Assert.Equal(New Object() {"1", "L1", "100", "2", "3"}, {lobjFloor("BUILDINGNO"), lobjFloor("BuildingName"),
            lobjFloor("TOTALPROPAREA"), lobjFloor("TotalTerraceArea"), lobjFloor("TotalNoOFUnits")})
        lobjUnits = lobjXml.readOccupationDetailsLORRETOR("LORRETOR", lvCount).Tables(0).Rows
        Assert.Equal(3, lvCount)
        Assert.Equal(New Object() {"1", "2", "3"}, {lobjUnits(0)("TYPE"), lobjUnits(1)("TYPE"), lobjUnits(2)("TYPE")})
        Assert.Equal("2", lobjUnits(0)("TerraceArea"))
    End Sub

    ''' <summary>The older reader fills the stair, lift, BUA and FSI floor columns as clsXML does, and
    ''' counts the occupation rows it returns.</summary>
    <Fact>
    Public Sub XmlOldFloorTotalsMatchTheirTags()
        Dim lobjXml As New clsXML_Old
        lobjXml.XMLFilePath = DataFile("AutoDCRFloors.xml")
        lobjXml.LoadXML()
        ' Row 1 is the same second floor checked for clsXML, with the same totals.
        Dim lobjFloor As DataRow = lobjXml.readBuildingDetails("PBUILDINGSTRUC", Nothing).Tables(0).Rows(1)
        Assert.Equal(New Object() {"145.5", "12", "4", "1.5", "157"}, {lobjFloor("TOTALPROPAREA"), lobjFloor("TotalStair"),
            lobjFloor("TotalLift"), lobjFloor("TotFSI"), lobjFloor("TotBUA")})
        Dim lvCount As Object = Nothing
        Assert.Equal(4, lobjXml.readOccupationDetails("PBUILDINGSTRUC", lvCount).Tables(0).Rows.Count)
        Assert.Equal(4, lvCount)
    End Sub

    ''' <summary>The older LORRETOR reader takes floors straight under BUILDING and tags each with the building's number.</summary>
    <Fact>
    Public Sub XmlOldLorretorFloorsCarryTheirBuildingNumber()
        Dim lsPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        ' The drawing is written inline: one FLOOR directly under a BUILDING whose No attribute is
        ' 7, holding a single FLAT with PROP 50.
        File.WriteAllText(lsPath, "<DRAWING><LORRETOR><BUILDING No=""7""><FLOOR><NAME>Ground</NAME><IND_FLAT>" &
            "<FLAT NO=""G1"" PROP=""50"" CARPET=""40"" BUA=""55"" BAL=""5"" TER=""2""/></IND_FLAT></FLOOR></BUILDING></LORRETOR></DRAWING>")
        Dim lobjXml As New clsXML_Old
        lobjXml.XMLFilePath = lsPath
        lobjXml.LoadXML()
        Dim lobjFloor As DataRow = lobjXml.readBuildingDetailsLORRETOR("LORRETOR", Nothing).Tables(0).Rows(0)
        ' The floor takes BUILDINGNO from the building's No attribute and TOTALPROPAREA from the
        ' lone flat's PROP.
        Assert.Equal(New Object() {"7", "Ground", "50"}, {lobjFloor("BUILDINGNO"), lobjFloor("FLOORNAME"), lobjFloor("TOTALPROPAREA")})
    End Sub

    ''' <summary>Property-tax tables (building name from the second attribute, a row per flat child),
    ''' AMC area and building details by child position, challan fee rows by fee-type ID.</summary>
    <Fact>
    Public Sub PropertyTaxAndAmcReadersTakeValuesByPosition()
        Dim lobjXml As clsXML = Loaded("AutoDCRTax.xml")
        Dim lvCount As Object = Nothing
        Dim lobjTax As DataSet = lobjXml.readProperty_Tax_Details("PROPERTY_TAX_DETAILS", lvCount)
        Assert.Equal(1, lvCount)
        ' Only the first five columns of the tax row are compared.
        Assert.Equal(New Object() {"1", "120", DBNull.Value, DBNull.Value, "1"}, lobjTax.Tables("PropoertyTax").Rows(0).ItemArray.Take(5).ToArray())
        ' BuildingHead's second value, 2, matches the two ResiFlatDetails rows, and each of those
        ' rows begins with the building name.
        Assert.Equal(New Object() {"Tower A", "2"}, lobjTax.Tables("BuildingHead").Rows(0).ItemArray.Take(2).ToArray())
        Assert.Equal(2, lobjTax.Tables("ResiFlatDetails").Rows.Count)
        Assert.Equal(New Object() {"Tower A", "101", "40", "55"}, lobjTax.Tables("ResiFlatDetails").Rows(0).ItemArray)
        Assert.Equal(New Object() {"Tower A", "S1", "15", "22"}, lobjTax.Tables("ShopsDetails").Rows(0).ItemArray)

        ' readAreaDetails and readChallanPaymentAMC return Decimal amounts rather than text, hence
        ' the D suffix.
        Assert.Equal(New Object() {"S-12", 100.5D, 98D, 0D}, lobjXml.readAreaDetails().Rows(0).ItemArray)
        Assert.Equal(New Object() {"1", "Hospital", "Public", "Health", "New", "50"}, lobjXml.readBuildingDetailsAMC().Rows(0).ItemArray)

        ' readChallanPaymentAMC works from XMLFilePath alone; LoadXML is not called again after
        ' the path changes.
        lobjXml.XMLFilePath = DataFile("AutoDCRChallan.xml")
        Dim lobjFees As DataTable = lobjXml.readChallanPaymentAMC()
        ' Rows are keyed by fee-type ID, 7, 5 and 52 here, and amounts a fee lacks come back as
        ' 0D.
        Assert.Equal(New Object() {"7", 200D, 5D, 1000D}, lobjFees.Rows(0).ItemArray)
        Assert.Equal(New Object() {"5", 0D, 0D, 5000D}, lobjFees.Rows(1).ItemArray)
        Assert.Equal(New Object() {"52", 0D, 0D, 250D}, lobjFees.Rows(2).ItemArray)
    End Sub

    <Fact>
    Public Sub GetEnumValuesMatchesNameIgnoringCase()
        ' AddData writes straight to the table, and the second row's EnumId is NULL.
        clsDataAccessFunctions.AddData("INSERT INTO Mst_ProposalMaster (EnumId, EnumType, Name) VALUES (4, 2, 'Residential')")
        clsDataAccessFunctions.AddData("INSERT INTO Mst_ProposalMaster (EnumId, EnumType, Name) VALUES (NULL, 2, 'Other')")
        ' The name matches whatever its case; a matched row with a NULL EnumId gives 0, and
        ' clsXML_Old matches in the same way.
        Assert.Equal(4, CInt(New clsXML().GetEnumValues(2, "RESIDENTIAL")))
        Assert.Equal(0, CInt(New clsXML().GetEnumValues(2, "other")))
        Assert.Equal(4, CInt(New clsXML_Old().GetEnumValues(2, "residential")))
    End Sub

    ''' <summary>A node with an ID goes under the parent whose first attribute is that ID, and an
    ''' existing one is updated there; with rootName and InsertBefore a root-level node goes before
    ''' the named child; pbIsChild adds an element carrying the ID as its attribute under the first
    ''' parent.</summary>
    <Fact>
    Public Sub AddNodePlacesNewNodes()
        Dim lsPath As String = DataFile("AutoDCR.xml", True)
        Dim lobjXml As New clsXML
        lobjXml.XMLFilePath = lsPath
        lobjXml.LoadXML()
        ' NOTE goes first to D2 as n1, then D1 gets n0, then D2 is given n2, which updates its
        ' NOTE rather than adding a second one.
        lobjXml.addNode("NOTE", "n1", "DISCRETION", "D2")
        lobjXml.addNode("NOTE", "n0", "DISCRETION", "D1")
        lobjXml.addNode("NOTE", "n2", "DISCRETION", "D2")
        lobjXml.addNode("REMARK", "", "DISCRETION", "Lift", True)
        ' rootName and InsertBefore are set on the instance and stay set, so they apply to the
        ' addNode calls made after them.
        lobjXml.rootName = "DISCRETIONS"
        lobjXml.InsertBefore = "DISCRETION"
        lobjXml.addNode("SUMMARY", "s1")
        Assert.True(lobjXml.SaveXML())

        Dim lobjDoc As New XmlDocument
        lobjDoc.Load(lsPath)
        Dim lobjDiscretions As XmlNode = lobjDoc.DocumentElement("DISCRETIONS")
        ' SUMMARY ends up between the two DISCRETION elements, that is, before the second of them.
        Assert.Equal(New String() {"DISCRETION", "SUMMARY", "DISCRETION"}, lobjDiscretions.ChildNodes.Cast(Of XmlNode).Select(Function(n) n.Name).ToArray())
        ' D2's first NOTE reads n2, so the third call replaced n1 instead of adding another NOTE.
        Assert.Equal(New String() {"n0", "n2"}, {lobjDiscretions.FirstChild("NOTE").InnerText, lobjDiscretions.LastChild("NOTE").InnerText})
        ' The element made for Lift is the last child of the first DISCRETION and carries Lift in
        ' its Name attribute.
        Assert.Equal("Lift", lobjDiscretions.FirstChild.LastChild.Attributes("Name").Value)
        File.Delete(lsPath)
    End Sub

    ''' <summary>An edit whose parent node is missing raises inside addNode, which answers False and
    ''' leaves the document as it was, so later edits and SaveXML still work.</summary>
    <Fact>
    Public Sub AddNodeUnderMissingParentChangesNothing()
        Dim lsPath As String = DataFile("AutoDCR.xml", True)
        Dim lobjXml As New clsXML
        lobjXml.XMLFilePath = lsPath
        lobjXml.LoadXML()
        Assert.False(lobjXml.addNode("NOTE", "n1", "NOPARENT"))
        ' After the failed call, the next addNode still succeeds and SaveXML writes the file.
        Assert.True(lobjXml.addNode("ZONE", "R2", "PLOT_DETAILS"))
        lobjXml.SaveXML()

        Dim lobjReloaded As New clsXML
        lobjReloaded.XMLFilePath = lsPath
        lobjReloaded.LoadXML()
        ' The reloaded file holds no NOTE at all, so the failed call left nothing behind, while
        ' ZONE under PLOT_DETAILS reads R2.
        Assert.False(lobjReloaded.chkNodeExists("NOTE"))
        Assert.Equal("R2", lobjReloaded.GetNodeText("ZONE", "PLOT_DETAILS"))
        File.Delete(lsPath)
    End Sub

End Class
