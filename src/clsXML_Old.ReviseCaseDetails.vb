Option Strict Off
Option Explicit On

Partial Public Class clsXML_Old

    ''' <summary>
    ''' Reads the first element named psNodeName from objXML into a DataSet. The set holds one
    ''' PLOTDETAILS row, plus one BUILDINGDETAILS row per margin entry of each BLDG_DETAIL.
    ''' pvBldgCount receives the number of building rows, which counts margin entries rather
    ''' than BLDG_DETAIL nodes. For example, two details with 3 and 2 entries give 5.
    ''' </summary>
    Public Function readReviseCaseDetails(ByVal psNodeName As String, ByRef pvBldgCount As Object) As DataSet
        '**************************************************************
        'Procedure Name	: readReviseCaseDetails
        'Create Date	: 20030713
        '**************************************************************
        Dim objNodeList As MSXML2.IXMLDOMNodeList
        ' Points first at the PLOT_DETAILS node and is later repointed at BLDG_DETAILS. The
        ' building loop reads whatever it holds at that time, so the two search loops must keep
        ' this order.
        Dim objPlotDetailsNode As MSXML2.IXMLDOMNode
        Dim objChildNode As MSXML2.IXMLDOMNode
        ' objChildNode walks the top-level and plot children, objChildNode1 one level deeper,
        ' objChildNode2 the entries under PROP_FSI, BALCONY, STAIRCASE, MARGIN and similar, and
        ' objChildNode3 the fields inside each margin entry.
        Dim objChildNode1 As MSXML2.IXMLDOMNode
        Dim objChildNode2 As MSXML2.IXMLDOMNode
        Dim objChildNode3 As MSXML2.IXMLDOMNode
        Dim objDataSet As DataSet
        Dim objDataRow As DataRow
        Dim lsMARGIN As String
        Dim lsMARGINS As String
        Dim lbIsWriteBalcony As Boolean
        Dim lbIsWriteFSI As Boolean
        ' Set per margin field to mark whether its name is one of the five the row accepts. It is
        ' cleared before each field is tested.
        Dim lbIsWriteNodeData As Boolean
        Dim lbIsNodeChanged As Boolean


        ' Each variable from here down to lsCOMM_FSI's group holds the text of one PLOT_DETAILS
        ' tag (or of a DEDUCTION or ADDITION child). It is copied once into the single plot row
        ' and not used again by the building loop.
        Dim lsAveragePlotDepth As String
        Dim lsAveragePlotWidth As String
        Dim lsADDITION_AMENITY_AREA As String
        Dim lsADDITION_DP_ROAD As String
        Dim lsADDITION_EXISTS_ROAD As String
        Dim lsADDITION_INTERNAL_ROAD As String
        Dim lsADDITION_OPEN_SPACE_AREA As String
        Dim lsADDITION_PROPACCESS_ROAD As String
        Dim lsADDITION_OTHER As String
        Dim lsADDITION_ROAD_ACQUIR_AREA As String
        Dim lsADDITION_RESERV_AREA As String
        Dim lsADDITION_TRANSFORMER_AREA As String
        Dim lsDEDUCTION_AMENITY_AREA As String
        Dim lsDEDUCTION_DP_ROAD As String
        Dim lsDEDUCTION_EXISTS_ROAD As String
        Dim lsDEDUCTION_INTERNAL_ROAD As String
        Dim lsDEDUCTION_OPEN_SPACE_AREA As String
        Dim lsDEDUCTION_PROPACCESS_ROAD As String
        Dim lsDEDUCTION_OTHER As String
        Dim lsDEDUCTION_ROAD_ACQUIR_AREA As String
        Dim lsDEDUCTION_RESERV_AREA As String
        Dim lsDEDUCTION_TRANSFORMER_AREA As String
        Dim lsTDR_AREA As String
        Dim lsPREV_EXCESS_BAL As String
        Dim lsPREV_PERM_FLOOR_AREA As String
        Dim lsPERM_BUP_AREA As String
        Dim lsPERV_PROP_AREA As String
        Dim lsEXISTING_FLOOR_AREA As String
        Dim lsPREV_PERM_FSI As String
        Dim lsPREV_CONSUME_FSI As String
        ' Although declared among the plot values, these four carry building values. They are
        ' reset for every BLDG_DETAIL and filled only from that detail's PROP_FSI children.
        Dim lsRESI_FSI As String
        Dim lsCOMM_FSI As String
        Dim lsIND_FSI As String
        Dim lsSPECIAL_FSI As String
        ' These four hold the plot-level RESI_FSI, COMM_FSI, IND_FSI and SPECIAL_FSI tags, and
        ' they end up in the plot row's columns of the same names.
        Dim lsPLOT_RESI_FSI As String
        Dim lsPLOT_COMM_FSI As String
        Dim lsPLOT_IND_FSI As String
        Dim lsPLOT_SPECIAL_FSI As String
        Dim lsPLOT_COVERAGE As String
        Dim lsPLOT_BLDG_USE As String
        Dim lsNET_PLOT_AREA As String
        Dim lsCLUB_AREA As String
        Dim lsEXCESSTENAMENT As String
        Dim lsEXCESSCOVERAGEAREA As String
        Dim lsZone As String
        Dim lsGross_plot_area As String
        Dim lsRadarodabasement As String
        Dim lsRadarodacolumn As String
        Dim lsPlot_structure As String
        'CHANGE THE PLOT USE...
        Dim lsPlot_useneww As String
        'CHANGE THE PLOTSUBUSE FOR NA TO RESIDENTIAL PROBLEM
        Dim lsPlot_newsubuse As String
        'Added PLOT USe GROUP
        Dim lsPlot_useGroupNew As String
        Dim lsUseNew As String
        ' lsSubUseNew first holds the plot BLDG_SUBUSE and is then reused for each building's
        ' BLDG_SUBUSE.
        Dim lsSubUseNew As String

        ' Holds the current detail's NO_OF_PWORK count. It both gates row creation under MARGIN or
        ' MARGINS and is stored in every row of that detail, so it must be read before the margin
        ' tag.
        Dim liPWpork As Short
        ' Holds the detail's NAME text. Every row produced for that detail gets the same NAME.
        Dim lsTempName As String
        Dim lsId As String
        Dim lsNAME_OF_PWORK As String
        Dim lsFLOOR_NO As String
        Dim lsBldgUse As String
        ' Building-level coverage, kept apart from lsPLOT_COVERAGE. The plot and building tables
        ' both have a COVERAGE column, and each table takes its own variable.
        Dim lsCOVERAGE As String
        Dim lsHEIGHT As String
        Dim lsTERRACE As String
        ' For one STAIRCASE tag, either this single value or the four per-use lsRESI_STAIR to
        ' lsSPECIAL_STAIR values is filled, never both. The choice depends on how many child nodes
        ' the tag has.
        Dim lsSTAIRCASE As String
        Dim lsLIFT As String
        Dim lsPASSAGE As String
        ' Filled by either NO_OF_TENEMS or NO_OF_TENEMNETS, and written to the NO_OF_TENEMNETS
        ' column.
        Dim lsNO_OF_TENEMNETS As String
        ' The four balcony values come only from named children of a BALCONY tag. A detail without
        ' BALCONY leaves all four at Nothing after the reset.
        Dim lsRESI_BAL As String
        Dim lsCOMM_BAL As String
        Dim lsIND_BAL As String
        Dim lsSPECIAL_BAL As String
        Dim lsRESI_STAIR As String
        Dim lsCOMM_STAIR As String
        Dim lsIND_STAIR As String
        Dim lsSPECIAL_STAIR As String
        Dim lsRESI_PASSAGE As String
        Dim lsCOMM_PASSAGE As String
        Dim lsIND_PASSAGE As String
        Dim lsSPECIAL_PASSAGE As String
        ' Hardship, lift-machine and basement values follow one pattern: each is filled only from
        ' a named child of its group tag, and a missing child leaves Nothing.
        Dim lsRESI_HARDSHIP As String
        Dim lsCOMM_HARDSHIP As String
        Dim lsIND_HARDSHIP As String
        Dim lsSPECIAL_HARDSHIP As String
        Dim lsRESI_LIFTMACHINE As String
        Dim lsCOMM_LIFTMACHINE As String
        Dim lsIND_LIFTMACHINE As String
        Dim lsSPECIAL_LIFTMACHINE As String
        Dim lsRESI_BASEMENT As String
        Dim lsCOMM_BASEMENT As String
        Dim lsIND_BASEMENT As String
        Dim lsSPECIAL_BASEMENT As String
        ' Read from inside PROP_FSI and written to the PROF_OFF column of each building row.
        Dim lsPROF_OFF As String

        ' A new DataSet is built on every call. It holds only the two tables added at the end.
        objDataSet = New DataSet
        ' getElementsByTagName matches the exact, case-sensitive name anywhere in the document, in
        ' document order. Only the first match is used. If nothing matches, objNodeList(0) is
        ' Nothing and reading its childNodes below fails.
        objNodeList = objXML.getElementsByTagName(psNodeName)
        '---------------------------------------------------------------
        'Reading 'PLOT_DETAILS' Node
        '---------------------------------------------------------------
        For Each objChildNode In objNodeList(0).childNodes
            ' This match is case-sensitive, unlike the tags inside. With several PLOT_DETAILS
            ' nodes the last one wins. With none, objPlotDetailsNode stays Nothing and reading
            ' its children below fails.
            If objChildNode.nodeName = "PLOT_DETAILS" Then
                objPlotDetailsNode = objChildNode
            End If
        Next
        '---------------------------------------------------------------
        'Creating Table ADOR with PLOT_DETAILS Node
        '---------------------------------------------------------------
        CreateRecordSet()
        ' Exactly one plot row is added per call, even when PLOT_DETAILS has no children.
        With rsPlotDetails
            ' NewRow gives a detached row shaped by rsPlotDetails' columns. Every name passed to
            ' Item below must be a column of that table, or the assignment raises an error.
            objDataRow = .NewRow()
            With objDataRow
                ' BeginEdit buffers the values set below until the edit ends. The AcceptChanges
                ' after Rows.Add closes it.
                .BeginEdit()
                '-------------------------------------------------------
                'Reading 'PLOT_DETAILS' Node
                '-------------------------------------------------------
                For Each objChildNode In objPlotDetailsNode.childNodes
                    ' Tag names are upper-cased before matching, so <zone> and <ZONE> both
                    ' fill ZONE. A tag that appears twice keeps its last value. A missing tag
                    ' leaves its variable at Nothing.
                    Select Case UCase(objChildNode.nodeName)
                        ' Only the tags listed in this Select are read. Any other PLOT_DETAILS
                        ' child, including building data placed here, leaves the plot row
                        ' untouched.
                        Case "BLDG_USE"
                            lsPLOT_BLDG_USE = objChildNode.text
                        Case "BLDG_STRUCTURE"
                            ' BLDG_STRUCTURE is held in lsUseNew and written only to the
                            ' BLDG_STRUCTURE column.
                            lsUseNew = objChildNode.text
                        Case "GROSS_PLOT_AREA"
                            lsGross_plot_area = objChildNode.text
                        Case "NET_PLOT_AREA"
                            lsNET_PLOT_AREA = objChildNode.text
                        Case "ZONE"
                            lsZone = objChildNode.text
                        Case "BLDG_SUBUSE"
                            lsSubUseNew = objChildNode.text
                        Case "AVERAGEPLOTWIDTH"
                            lsAveragePlotWidth = objChildNode.text
                        Case "AVERAGEPLOTDEPTH"
                            lsAveragePlotDepth = objChildNode.text
                        Case "EXCESSTENAMENT"
                            lsEXCESSTENAMENT = objChildNode.text
                        Case "EXCESSCOVERAGEAREA"
                            lsEXCESSCOVERAGEAREA = objChildNode.text
                        Case "CLUB_AREA"
                            lsCLUB_AREA = objChildNode.text
                        Case "PLOT_USE"
                            lsPlot_useneww = objChildNode.text
                        Case "PLOT_SUBUSE"
                            lsPlot_newsubuse = objChildNode.text
                        Case "PLOT_USE_GROUP"
                            lsPlot_useGroupNew = objChildNode.text
                        Case "PLOT_STRUCTURE"
                            lsPlot_structure = objChildNode.text
                        Case "RADARODACOLUMN"
                            lsRadarodacolumn = objChildNode.text
                        Case "RADARODABASEMENT"
                            lsRadarodabasement = objChildNode.text
                        ' DEDUCTION is a group tag, not a value. Its own text is never read, only
                        ' its children, and each child fills the DEDUCTION_ variable of the same
                        ' name.
                        Case "DEDUCTION"
                            ' A child may appear in both DEDUCTION and ADDITION. For example,
                            ' <DP_ROAD> in each fills lsDEDUCTION_DP_ROAD and lsADDITION_DP_ROAD
                            ' separately, and neither overwrites the other.
                            For Each objChildNode1 In objChildNode.childNodes
                                ' Tags under DEDUCTION are compared exactly as written, so
                                ' only upper-case names match. ADDITION below upper-cases them
                                ' first.
                                Select Case objChildNode1.nodeName
                                    Case "ROAD_ACQUIR_AREA"
                                        lsDEDUCTION_ROAD_ACQUIR_AREA = objChildNode1.text
                                    Case "DP_ROAD"
                                        lsDEDUCTION_DP_ROAD = objChildNode1.text
                                    Case "EXISTS_ROAD"
                                        lsDEDUCTION_EXISTS_ROAD = objChildNode1.text
                                    Case "RESERV_AREA"
                                        lsDEDUCTION_RESERV_AREA = objChildNode1.text
                                    Case "AMENITY_AREA"
                                        lsDEDUCTION_AMENITY_AREA = objChildNode1.text
                                    Case "OPEN_SPACE_AREA"
                                        lsDEDUCTION_OPEN_SPACE_AREA = objChildNode1.text
                                    Case "INTERNAL_ROAD"
                                        lsDEDUCTION_INTERNAL_ROAD = objChildNode1.text
                                    Case "PROPACCESS_ROAD"
                                        lsDEDUCTION_PROPACCESS_ROAD = objChildNode1.text
                                    Case "TRANSFORMER_AREA"
                                        lsDEDUCTION_TRANSFORMER_AREA = objChildNode1.text
                                    Case "OTHER"
                                        lsDEDUCTION_OTHER = objChildNode1.text
                                End Select
                            Next
                        ' Like DEDUCTION, only the children are read. They are matched after
                        ' upper-casing, so <dp_road> here fills ADDITION_DP_ROAD, while the same
                        ' tag under DEDUCTION would be skipped.
                        Case "ADDITION"
                            For Each objChildNode1 In objChildNode.childNodes
                                Select Case UCase(objChildNode1.nodeName)
                                    Case "ROAD_ACQUIR_AREA"
                                        lsADDITION_ROAD_ACQUIR_AREA = objChildNode1.text
                                    Case "DP_ROAD"
                                        lsADDITION_DP_ROAD = objChildNode1.text
                                    Case "EXISTS_ROAD"
                                        lsADDITION_EXISTS_ROAD = objChildNode1.text
                                    Case "RESERV_AREA"
                                        lsADDITION_RESERV_AREA = objChildNode1.text
                                    Case "AMENITY_AREA"
                                        lsADDITION_AMENITY_AREA = objChildNode1.text
                                    Case "OPEN_SPACE_AREA"
                                        lsADDITION_OPEN_SPACE_AREA = objChildNode1.text
                                    Case "INTERNAL_ROAD"
                                        lsADDITION_INTERNAL_ROAD = objChildNode1.text
                                    Case "PROPACCESS_ROAD"
                                        lsADDITION_PROPACCESS_ROAD = objChildNode1.text
                                    Case "TRANSFORMER_AREA"
                                        lsADDITION_TRANSFORMER_AREA = objChildNode1.text
                                    Case "OTHER"
                                        lsADDITION_OTHER = objChildNode1.text
                                End Select
                            Next
                        ' The plot fields that follow sit directly under PLOT_DETAILS and are
                        ' matched after upper-casing, like the other plot tags.
                        Case "TDR_AREA"
                            lsTDR_AREA = objChildNode.text
                        Case "PREV_EXCESS_BAL"
                            lsPREV_EXCESS_BAL = objChildNode.text
                        Case "PREV_PERM_FLOOR_AREA"
                            lsPREV_PERM_FLOOR_AREA = objChildNode.text
                        Case "PERM_BUP_AREA"
                            lsPERM_BUP_AREA = objChildNode.text
                        Case "PERV_PROP_AREA"
                            lsPERV_PROP_AREA = objChildNode.text
                        Case "EXISTING_FLOOR_AREA"
                            lsEXISTING_FLOOR_AREA = objChildNode.text
                        Case "PREV_PERM_FSI"
                            lsPREV_PERM_FSI = objChildNode.text
                        Case "PREV_CONSUME_FSI"
                            lsPREV_CONSUME_FSI = objChildNode.text
                        Case "RESI_FSI"
                            ' Plot-level FSI values go to the lsPLOT_ variables. This keeps
                            ' them apart from lsRESI_FSI and the others, which carry
                            ' per-building PROP_FSI values.
                            lsPLOT_RESI_FSI = objChildNode.text
                        Case "COMM_FSI"
                            lsPLOT_COMM_FSI = objChildNode.text
                        Case "IND_FSI"
                            lsPLOT_IND_FSI = objChildNode.text
                        Case "SPECIAL_FSI"
                            lsPLOT_SPECIAL_FSI = objChildNode.text
                        ' Plot coverage goes to lsPLOT_COVERAGE, so a building's COVERAGE tag read
                        ' later cannot replace the plot row's value.
                        Case "COVERAGE"
                            lsPLOT_COVERAGE = objChildNode.text
                    End Select
                Next
                ' The plot row is filled before the building loop starts. The building loop
                ' overwrites lsSubUseNew, so moving these assignments later would store a
                ' building's sub-use as the plot's.
                .Item("BLDG_USE") = lsPLOT_BLDG_USE
                .Item("BLDG_STRUCTURE") = lsUseNew
                .Item("GROSS_PLOT_AREA") = lsGross_plot_area
                .Item("NET_PLOT_AREA") = lsNET_PLOT_AREA
                .Item("ZONE") = lsZone
                ' The plot table's column names AveragePlotDepth and AveragePlotWidth are written
                ' in mixed case, while the XML tags are matched upper-cased. The two need not
                ' agree, because each side is spelled out here.
                .Item("AveragePlotDepth") = lsAveragePlotDepth
                .Item("AveragePlotWidth") = lsAveragePlotWidth
                .Item("BLDG_SUBUSE") = lsSubUseNew
                .Item("DEDUCTION_ROAD_ACQUIR_AREA") = lsDEDUCTION_ROAD_ACQUIR_AREA
                .Item("DEDUCTION_DP_ROAD") = lsDEDUCTION_DP_ROAD
                .Item("DEDUCTION_EXISTS_ROAD") = lsDEDUCTION_EXISTS_ROAD
                .Item("DEDUCTION_AMENITY_AREA") = lsDEDUCTION_AMENITY_AREA
                .Item("DEDUCTION_OPEN_SPACE_AREA") = lsDEDUCTION_OPEN_SPACE_AREA
                .Item("DEDUCTION_INTERNAL_ROAD") = lsDEDUCTION_INTERNAL_ROAD
                .Item("DEDUCTION_PROPACCESS_ROAD") = lsDEDUCTION_PROPACCESS_ROAD
                .Item("DEDUCTION_TRANSFORMER_AREA") = lsDEDUCTION_TRANSFORMER_AREA
                .Item("DEDUCTION_OTHER") = lsDEDUCTION_OTHER
                .Item("ADDITION_ROAD_ACQUIR_AREA") = lsADDITION_ROAD_ACQUIR_AREA
                .Item("ADDITION_DP_ROAD") = lsADDITION_DP_ROAD
                .Item("ADDITION_EXISTS_ROAD") = lsADDITION_EXISTS_ROAD
                .Item("ADDITION_AMENITY_AREA") = lsADDITION_AMENITY_AREA
                .Item("ADDITION_OPEN_SPACE_AREA") = lsADDITION_OPEN_SPACE_AREA
                .Item("ADDITION_INTERNAL_ROAD") = lsADDITION_INTERNAL_ROAD
                .Item("ADDITION_PROPACCESS_ROAD") = lsADDITION_PROPACCESS_ROAD
                .Item("ADDITION_TRANSFORMER_AREA") = lsADDITION_TRANSFORMER_AREA
                .Item("ADDITION_OTHER") = lsADDITION_OTHER
                .Item("TDR_AREA") = lsTDR_AREA
                .Item("PREV_EXCESS_BAL") = lsPREV_EXCESS_BAL
                .Item("PREV_PERM_FLOOR_AREA") = lsPREV_PERM_FLOOR_AREA
                .Item("PERM_BUP_AREA") = lsPERM_BUP_AREA
                .Item("PERV_PROP_AREA") = lsPERV_PROP_AREA
                .Item("EXISTING_FLOOR_AREA") = lsEXISTING_FLOOR_AREA
                .Item("PREV_PERM_FSI") = lsPREV_PERM_FSI
                .Item("PREV_CONSUME_FSI") = lsPREV_CONSUME_FSI
                ' These plot FSI columns take the lsPLOT_ values. The building table's RESI_FSI to
                ' SPECIAL_FSI columns are filled separately from each detail's PROP_FSI, so
                ' changing one table's source does not affect the other.
                .Item("RESI_FSI") = lsPLOT_RESI_FSI
                .Item("COMM_FSI") = lsPLOT_COMM_FSI
                .Item("IND_FSI") = lsPLOT_IND_FSI
                .Item("SPECIAL_FSI") = lsPLOT_SPECIAL_FSI
                .Item("COVERAGE") = lsPLOT_COVERAGE
                ' The order of these assignments does not matter. Each writes its own column of
                ' the buffered row, and nothing is stored in the table until the row is added
                ' below.
                .Item("DEDUCTION_RESERV_AREA") = lsDEDUCTION_RESERV_AREA
                .Item("ADDITION_RESERV_AREA") = lsADDITION_RESERV_AREA
                .Item("EXCESSTENAMENT") = lsEXCESSTENAMENT
                .Item("EXCESSCOVERAGEAREA") = lsEXCESSCOVERAGEAREA
                .Item("CLUB_AREA") = lsCLUB_AREA
                .Item("PLOT_USE") = lsPlot_useneww
                .Item("PLOT_SUBUSE") = lsPlot_newsubuse
                .Item("PLOT_USE_GROUP") = lsPlot_useGroupNew
                .Item("PLOT_STRUCTURE") = lsPlot_structure
                .Item("RADARODACOLUMN") = lsRadarodacolumn
                .Item("RADARODABASEMENT") = lsRadarodabasement

                ' AcceptChanges leaves the row Unchanged rather than Added, and it also ends
                ' the edit begun above. A later GetChanges or adapter update sees no pending
                ' insert for this row.
                rsPlotDetails.Rows.Add(objDataRow)
                .AcceptChanges()
            End With
        End With
        '---------------------------------------------------------------
        'Reading 'BLDG_DETAILS' Node
        '---------------------------------------------------------------
        For Each objChildNode In objNodeList(0).childNodes
            ' If several BLDG_DETAILS nodes exist, the last one is used. If none exists,
            ' objPlotDetailsNode still points at PLOT_DETAILS. The loop below then walks the
            ' plot node and adds building rows only if it holds BLDG_DETAIL children.
            If objChildNode.nodeName = "BLDG_DETAILS" Then
                objPlotDetailsNode = objChildNode
            End If
        Next
        'BLDG_DETAILS node
        '---------------------------------------------------------------
        'Creating Table ADOR with BLDG_DETAILS Node
        '---------------------------------------------------------------
        objDataRow = Nothing
        ' lsSubUseNew still holds the plot's BLDG_SUBUSE here, and the loop below overwrites it.
        ' With plot sub-use "X", a first detail with "Y" and a second with none, the second
        ' detail's rows get "X" from this copy rather than "Y" left over from the first.
        Dim lsPlotSubUse As String = lsSubUseNew
        ' rsBuildingDetails must already carry every column written below, including FRONT, SIDE1,
        ' SIDE2, REAR and NAME_OF_PWORK. Otherwise the first Item call on a new row raises an
        ' error.
        With rsBuildingDetails
            ' Children are visited in document order. Each BLDG_DETAIL is processed completely,
            ' and its rows are added, before the next one is read.
            For Each objChildNode In objPlotDetailsNode.childNodes
                Select Case UCase(objChildNode.nodeName)
                    ' This Select has only one case, so any child other than BLDG_DETAIL is
                    ' skipped without error.
                    Case "BLDG_DETAIL"

                        ' The building variables are reset for each BLDG_DETAIL node, so a
                        ' detail that omits a tag does not inherit the previous detail's value.
                        ' BLDG_SUBUSE falls back to the one of PLOT_DETAILS.
                        lsTempName = Nothing : liPWpork = 0 : lsNAME_OF_PWORK = Nothing : lsFLOOR_NO = Nothing
                        lsBldgUse = Nothing : lsSubUseNew = lsPlotSubUse : lsCOVERAGE = Nothing : lsHEIGHT = Nothing
                        lsTERRACE = Nothing : lsLIFT = Nothing : lsNO_OF_TENEMNETS = Nothing : lsPROF_OFF = Nothing
                        lsCOMM_FSI = Nothing : lsRESI_FSI = Nothing : lsIND_FSI = Nothing : lsSPECIAL_FSI = Nothing
                        lsRESI_BAL = Nothing : lsCOMM_BAL = Nothing : lsIND_BAL = Nothing : lsSPECIAL_BAL = Nothing
                        lsSTAIRCASE = Nothing : lsRESI_STAIR = Nothing : lsCOMM_STAIR = Nothing : lsIND_STAIR = Nothing : lsSPECIAL_STAIR = Nothing
                        lsPASSAGE = Nothing : lsRESI_PASSAGE = Nothing : lsCOMM_PASSAGE = Nothing : lsIND_PASSAGE = Nothing : lsSPECIAL_PASSAGE = Nothing
                        lsRESI_HARDSHIP = Nothing : lsCOMM_HARDSHIP = Nothing : lsIND_HARDSHIP = Nothing : lsSPECIAL_HARDSHIP = Nothing
                        lsRESI_LIFTMACHINE = Nothing : lsCOMM_LIFTMACHINE = Nothing : lsIND_LIFTMACHINE = Nothing : lsSPECIAL_LIFTMACHINE = Nothing
                        lsRESI_BASEMENT = Nothing : lsCOMM_BASEMENT = Nothing : lsIND_BASEMENT = Nothing : lsSPECIAL_BASEMENT = Nothing
                        ' Tags within a detail are handled in the order they appear. Values read
                        ' here persist only until the next BLDG_DETAIL reset.
                        For Each objChildNode1 In objChildNode.childNodes
                            lbIsNodeChanged = False
                            ' Matching is done after upper-casing, so <name> and <NAME> both fill
                            ' lsTempName.
                            Select Case UCase(objChildNode1.nodeName)
                                Case "NAME"
                                    lsTempName = objChildNode1.text
                                Case "NO_OF_PWORK"
                                    ' Val reads leading digits and stops at the first
                                    ' character it cannot use, so "3A" gives 3 and "A3" gives
                                    ' 0. The Double result is rounded into a Short, so "2.5"
                                    ' becomes 2 and "3.5" becomes 4. A value above 32767
                                    ' raises an overflow.
                                    liPWpork = Val(objChildNode1.text)
                                Case "NAME_OF_PWORK"
                                    lsNAME_OF_PWORK = objChildNode1.text
                                Case "FLOOR_NO"
                                    lsFLOOR_NO = objChildNode1.text
                                Case "BLDG_USE"
                                    lsBldgUse = objChildNode1.text
                                ' A detail's own BLDG_SUBUSE replaces the plot value restored by
                                ' the reset. It holds only for this detail's rows.
                                Case "BLDG_SUBUSE"
                                    lsSubUseNew = objChildNode1.text
                                Case "COVERAGE"
                                    lsCOVERAGE = objChildNode1.text
                                Case "HEIGHT"
                                    lsHEIGHT = objChildNode1.text
                                Case "TERRACE"
                                    lsTERRACE = objChildNode1.text
                                Case "LIFT"
                                    lsLIFT = objChildNode1.text
                                ' Both spellings fill the same value. When both appear in one
                                ' detail, the later tag wins.
                                Case "NO_OF_TENEMS"
                                    lsNO_OF_TENEMNETS = objChildNode1.text
                                Case "NO_OF_TENEMNETS"
                                    lsNO_OF_TENEMNETS = objChildNode1.text
                                ' PROP_FSI, like BALCONY, has no plain-value form. Only its named
                                ' children are read, and bare text inside it matches no case.
                                Case "PROP_FSI"
                                    For Each objChildNode2 In objChildNode1.childNodes
                                        lbIsWriteFSI = False
                                        Select Case UCase(objChildNode2.nodeName)
                                            Case "COMM_FSI"
                                                lsCOMM_FSI = objChildNode2.text
                                            Case "RESI_FSI"
                                                lsRESI_FSI = objChildNode2.text
                                            Case "IND_FSI"
                                                lsIND_FSI = objChildNode2.text
                                            Case "SPECIAL_FSI"
                                                lsSPECIAL_FSI = objChildNode2.text
                                            ' PROF_OFF is read only from inside PROP_FSI, not as
                                            ' a direct child of BLDG_DETAIL.
                                            Case "PROF_OFF"
                                                lsPROF_OFF = objChildNode2.text
                                        End Select
                                    Next
                                ' Each named child fills one balcony value. A repeated child keeps
                                ' the last text seen within this detail.
                                Case "BALCONY"
                                    For Each objChildNode2 In objChildNode1.childNodes
                                        lbIsWriteBalcony = False
                                        Select Case UCase(objChildNode2.nodeName)
                                            Case "RESI_BAL"
                                                lsRESI_BAL = objChildNode2.text
                                            Case "COMM_BAL"
                                                lsCOMM_BAL = objChildNode2.text
                                            Case "IND_BAL"
                                                lsIND_BAL = objChildNode2.text
                                            Case "SPECIAL_BAL"
                                                lsSPECIAL_BAL = objChildNode2.text
                                        End Select
                                    Next
                                Case "STAIRCASE"
                                    ' A plain value counts as one text child node.
                                    ' <STAIRCASE>2</STAIRCASE> has one child, so STAIRCASE
                                    ' gets "2". A split needs at least two children:
                                    ' <STAIRCASE><RESI_STAIR>1</RESI_STAIR></STAIRCASE> has
                                    ' only one, so its text "1" lands in STAIRCASE and
                                    ' RESI_STAIR keeps its earlier value.
                                    If objChildNode1.childNodes.length > 1 Then
                                        ' Each named child fills its per-use stair value. Children
                                        ' with other names are skipped, and lsSTAIRCASE keeps the
                                        ' Nothing set by the reset.
                                        For Each objChildNode2 In objChildNode1.childNodes
                                            Select Case UCase(objChildNode2.nodeName)
                                                Case "RESI_STAIR"
                                                    lsRESI_STAIR = objChildNode2.text
                                                Case "COMM_STAIR"
                                                    lsCOMM_STAIR = objChildNode2.text
                                                Case "IND_STAIR"
                                                    lsIND_STAIR = objChildNode2.text
                                                Case "SPECIAL_STAIR"
                                                    lsSPECIAL_STAIR = objChildNode2.text
                                            End Select
                                        Next
                                    Else
                                        ' The node's text joins the text of all its descendants. A
                                        ' single nested element is therefore stored here as its
                                        ' inner text rather than as a per-use value.
                                        lsSTAIRCASE = objChildNode1.text
                                    End If
                                Case "PASSAGE"
                                    ' The same rule applies as for STAIRCASE. Two or more
                                    ' children fill the per-use passage values. A plain value,
                                    ' or a single child, fills PASSAGE with the whole text.
                                    If objChildNode1.childNodes.length > 1 Then
                                        ' With two or more children, lsPASSAGE stays at Nothing
                                        ' from the reset and only the matching per-use passage
                                        ' values are set.
                                        For Each objChildNode2 In objChildNode1.childNodes
                                            Select Case UCase(objChildNode2.nodeName)
                                                Case "RESI_PASSAGE"
                                                    lsRESI_PASSAGE = objChildNode2.text
                                                Case "COMM_PASSAGE"
                                                    lsCOMM_PASSAGE = objChildNode2.text
                                                Case "IND_PASSAGE"
                                                    lsIND_PASSAGE = objChildNode2.text
                                                Case "SPECIAL_PASSAGE"
                                                    lsSPECIAL_PASSAGE = objChildNode2.text
                                            End Select
                                        Next
                                    Else
                                        ' The text here joins all descendant text. A lone
                                        ' <RESI_PASSAGE>4</RESI_PASSAGE> inside PASSAGE yields "4"
                                        ' in the PASSAGE column and nothing in RESI_PASSAGE.
                                        lsPASSAGE = objChildNode1.text
                                    End If
                                Case "HARDSHIPAREA"
                                    ' Unlike STAIRCASE and PASSAGE, this has no plain-value
                                    ' form. A bare text value is a "#text" node, which matches
                                    ' no case and is ignored. The same holds for
                                    ' LIFTMACHINEROOM and BASEMENTSTORE.
                                    For Each objChildNode2 In objChildNode1.childNodes
                                        Select Case UCase(objChildNode2.nodeName)
                                            Case "RESI_HARDSHIP"
                                                lsRESI_HARDSHIP = objChildNode2.text
                                            Case "COMM_HARDSHIP"
                                                lsCOMM_HARDSHIP = objChildNode2.text
                                            Case "IND_HARDSHIP"
                                                lsIND_HARDSHIP = objChildNode2.text
                                            Case "SPECIAL_HARDSHIP"
                                                lsSPECIAL_HARDSHIP = objChildNode2.text
                                        End Select
                                    Next
                                Case "LIFTMACHINEROOM"
                                    For Each objChildNode2 In objChildNode1.childNodes
                                        Select Case UCase(objChildNode2.nodeName)
                                            Case "RESI_LIFTMACHINE"
                                                lsRESI_LIFTMACHINE = objChildNode2.text
                                            Case "COMM_LIFTMACHINE"
                                                lsCOMM_LIFTMACHINE = objChildNode2.text
                                            Case "IND_LIFTMACHINE"
                                                lsIND_LIFTMACHINE = objChildNode2.text
                                            Case "SPECIAL_LIFTMACHINE"
                                                lsSPECIAL_LIFTMACHINE = objChildNode2.text
                                        End Select
                                    Next
                                Case "BASEMENTSTORE"
                                    For Each objChildNode2 In objChildNode1.childNodes
                                        Select Case UCase(objChildNode2.nodeName)
                                            Case "RESI_BASEMENT"
                                                lsRESI_BASEMENT = objChildNode2.text
                                            Case "COMM_BASEMENT"
                                                lsCOMM_BASEMENT = objChildNode2.text
                                            Case "IND_BASEMENT"
                                                lsIND_BASEMENT = objChildNode2.text
                                            Case "SPECIAL_BASEMENT"
                                                lsSPECIAL_BASEMENT = objChildNode2.text
                                        End Select
                                    Next
                                ' Rows are written only when MARGIN is reached, using whatever
                                ' values have been read so far. Tags that come after MARGIN
                                ' inside the same BLDG_DETAIL do not reach these rows. So
                                ' NO_OF_PWORK and every building value must come before MARGIN.
                                Case "MARGIN"
                                    ' When NO_OF_PWORK is 0 or non-numeric, liPWpork is 0 and
                                    ' this detail adds no row. The same happens when
                                    ' NO_OF_PWORK is absent from the detail.
                                    If liPWpork > 0 Then
                                        ' The upper-cased tag name is kept in lsMARGIN and checked
                                        ' again before the margin entries are walked.
                                        lsMARGIN = UCase(objChildNode1.nodeName)
                                        If lsMARGIN = "MARGIN" Then
                                            ' Each child node of MARGIN becomes one row,
                                            ' whatever its name. A detail with three margin
                                            ' entries adds three rows that share all the
                                            ' detail's values and differ only in the margin
                                            ' fields.
                                            For Each objChildNode2 In objChildNode1.childNodes
                                                ' A fresh row is made for every margin entry.
                                                ' objDataRow is only a working reference, and
                                                ' earlier rows are already stored in the table.
                                                objDataRow = rsBuildingDetails.NewRow
                                                With objDataRow
                                                    ' The edit stays open while the fixed values and
                                                    ' then the margin fields are written. Rows.Add and
                                                    ' AcceptChanges below end it.
                                                    .BeginEdit()
                                                    ' lsId holds the string "1", so every building row
                                                    ' gets the same ID. Rows are told apart only by
                                                    ' their margin values and NAME_OF_PWORK.
                                                    lsId = 1
                                                    .Item("ID") = lsId
                                                    .Item("NAME") = lsTempName
                                                    ' The column gets the parsed Short, not the raw tag
                                                    ' text. A NO_OF_PWORK of "3A" is stored as 3.
                                                    .Item("NO_OF_PWORK") = liPWpork
                                                    .Item("FLOOR_NO") = lsFLOOR_NO
                                                    .Item("BLDG_USE") = lsBldgUse
                                                    ' Holds either this detail's BLDG_SUBUSE or, when
                                                    ' the detail has none, the plot's value copied
                                                    ' before the loop.
                                                    .Item("BLDG_SUBUSE") = lsSubUseNew
                                                    .Item("COVERAGE") = lsCOVERAGE
                                                    .Item("HEIGHT") = lsHEIGHT
                                                    .Item("TERRACE") = lsTERRACE
                                                    ' Only one of STAIRCASE and the four per-use stair
                                                    ' columns is normally filled for a detail. The
                                                    ' others stay Nothing from the reset.
                                                    .Item("STAIRCASE") = lsSTAIRCASE
                                                    .Item("LIFT") = lsLIFT
                                                    .Item("PASSAGE") = lsPASSAGE
                                                    .Item("NO_OF_TENEMNETS") = lsNO_OF_TENEMNETS
                                                    ' These building FSI columns share their names with
                                                    ' the plot table's columns but take this detail's
                                                    ' PROP_FSI values.
                                                    .Item("COMM_FSI") = lsCOMM_FSI
                                                    .Item("RESI_FSI") = lsRESI_FSI
                                                    .Item("IND_FSI") = lsIND_FSI
                                                    .Item("SPECIAL_FSI") = lsSPECIAL_FSI
                                                    .Item("RESI_BAL") = lsRESI_BAL
                                                    .Item("COMM_BAL") = lsCOMM_BAL
                                                    .Item("IND_BAL") = lsIND_BAL
                                                    .Item("SPECIAL_BAL") = lsSPECIAL_BAL
                                                    .Item("RESI_STAIR") = lsRESI_STAIR
                                                    .Item("COMM_STAIR") = lsCOMM_STAIR
                                                    .Item("IND_STAIR") = lsIND_STAIR
                                                    .Item("SPECIAL_STAIR") = lsSPECIAL_STAIR
                                                    .Item("RESI_PASSAGE") = lsRESI_PASSAGE
                                                    .Item("COMM_PASSAGE") = lsCOMM_PASSAGE
                                                    .Item("IND_PASSAGE") = lsIND_PASSAGE
                                                    .Item("SPECIAL_PASSAGE") = lsSPECIAL_PASSAGE
                                                    .Item("RESI_HARDSHIP") = lsRESI_HARDSHIP
                                                    .Item("COMM_HARDSHIP") = lsCOMM_HARDSHIP
                                                    .Item("IND_HARDSHIP") = lsIND_HARDSHIP
                                                    .Item("SPECIAL_HARDSHIP") = lsSPECIAL_HARDSHIP
                                                    .Item("RESI_LIFTMACHINE") = lsRESI_LIFTMACHINE
                                                    .Item("COMM_LIFTMACHINE") = lsCOMM_LIFTMACHINE
                                                    .Item("IND_LIFTMACHINE") = lsIND_LIFTMACHINE
                                                    .Item("SPECIAL_LIFTMACHINE") = lsSPECIAL_LIFTMACHINE
                                                    .Item("RESI_BASEMENT") = lsRESI_BASEMENT
                                                    .Item("COMM_BASEMENT") = lsCOMM_BASEMENT
                                                    .Item("IND_BASEMENT") = lsIND_BASEMENT
                                                    .Item("SPECIAL_BASEMENT") = lsSPECIAL_BASEMENT
                                                    .Item("PROF_OFF") = lsPROF_OFF
                                                    ' Only PWORKNAME, FRONT, SIDE1, SIDE2 and REAR are
                                                    ' written, and other children are skipped. Names are
                                                    ' upper-cased first, so <front> fills FRONT. The
                                                    ' table must have FRONT, SIDE1, SIDE2 and REAR
                                                    ' columns.
                                                    For Each objChildNode3 In objChildNode2.childNodes
                                                        ' Resetting here means a match on one field does not
                                                        ' carry over to the next. A following <NOTE> child
                                                        ' would otherwise be written as a column named NOTE.
                                                        lbIsWriteNodeData = False
                                                        Select Case UCase(objChildNode3.nodeName)
                                                            Case "PWORKNAME"
                                                                lbIsWriteNodeData = True
                                                            Case "FRONT"
                                                                lbIsWriteNodeData = True
                                                            Case "SIDE1"
                                                                lbIsWriteNodeData = True
                                                            Case "SIDE2"
                                                                lbIsWriteNodeData = True
                                                            Case "REAR"
                                                                lbIsWriteNodeData = True
                                                        End Select
                                                        If lbIsWriteNodeData = True Then
                                                            ' PWORKNAME is the one accepted field whose column
                                                            ' name differs from its tag, so it gets its own
                                                            ' branch.
                                                            If UCase(objChildNode3.nodeName) = "PWORKNAME" Then
                                                                ' The NAME_OF_PWORK column takes the PWORKNAME of
                                                                ' each margin entry.
                                                                .Item("NAME_OF_PWORK") = objChildNode3.text
                                                            Else
                                                                ' Only FRONT, SIDE1, SIDE2 or REAR reach this line,
                                                                ' and the upper-cased tag is used as the column
                                                                ' name. For example, <side2>1.5</side2> stores "1.5"
                                                                ' in SIDE2.
                                                                .Item(UCase(objChildNode3.nodeName)) = objChildNode3.text
                                                            End If
                                                        End If
                                                    Next
                                                    ' Building rows are accepted the same way as the
                                                    ' plot row, so none of them shows as a pending
                                                    ' insert.
                                                    rsBuildingDetails.Rows.Add(objDataRow)
                                                    ' The row is added before AcceptChanges, so it moves
                                                    ' from Added to Unchanged within the table.
                                                    .AcceptChanges()
                                                End With
                                            Next
                                        End If
                                    End If
                                ' MARGINS is handled exactly like MARGIN, with one row per
                                ' child node. Any column added to one branch must be added to
                                ' the other, or rows from the two tag forms will differ.
                                Case "MARGINS"
                                    ' As in the MARGIN branch, a detail whose count is 0 adds no
                                    ' rows, even when MARGINS has entries.
                                    If liPWpork > 0 Then
                                        ' The upper-cased tag name is kept in lsMARGINS and
                                        ' checked before the entries are walked, mirroring the
                                        ' MARGIN branch.
                                        lsMARGINS = UCase(objChildNode1.nodeName)
                                        If lsMARGINS = "MARGINS" Then
                                            ' Each child of MARGINS becomes one row, whatever its
                                            ' name. Two entries give two rows with the same detail
                                            ' values.
                                            For Each objChildNode2 In objChildNode1.childNodes
                                                ' A new row per entry, built from rsBuildingDetails'
                                                ' columns, like the MARGIN branch.
                                                objDataRow = rsBuildingDetails.NewRow
                                                With objDataRow
                                                    .BeginEdit()
                                                    ' The same fixed ID "1" as in the MARGIN branch, so
                                                    ' rows from both tag forms carry the same ID.
                                                    lsId = 1
                                                    .Item("ID") = lsId
                                                    .Item("NAME") = lsTempName
                                                    ' Stores the parsed count. Because this line sits
                                                    ' inside the liPWpork > 0 check, the stored value is
                                                    ' always at least 1.
                                                    .Item("NO_OF_PWORK") = liPWpork
                                                    .Item("FLOOR_NO") = lsFLOOR_NO
                                                    .Item("BLDG_USE") = lsBldgUse
                                                    ' Either the detail's own BLDG_SUBUSE or the plot
                                                    ' fallback, as in the MARGIN branch.
                                                    .Item("BLDG_SUBUSE") = lsSubUseNew
                                                    .Item("COVERAGE") = lsCOVERAGE
                                                    .Item("HEIGHT") = lsHEIGHT
                                                    .Item("TERRACE") = lsTERRACE
                                                    ' The fixed columns from here to PROF_OFF must match
                                                    ' the MARGIN branch's list, and in the same column
                                                    ' names.
                                                    .Item("STAIRCASE") = lsSTAIRCASE
                                                    .Item("LIFT") = lsLIFT
                                                    .Item("PASSAGE") = lsPASSAGE
                                                    .Item("NO_OF_TENEMNETS") = lsNO_OF_TENEMNETS
                                                    .Item("COMM_FSI") = lsCOMM_FSI
                                                    .Item("RESI_FSI") = lsRESI_FSI
                                                    .Item("IND_FSI") = lsIND_FSI
                                                    .Item("SPECIAL_FSI") = lsSPECIAL_FSI
                                                    .Item("RESI_BAL") = lsRESI_BAL
                                                    .Item("COMM_BAL") = lsCOMM_BAL
                                                    .Item("IND_BAL") = lsIND_BAL
                                                    .Item("SPECIAL_BAL") = lsSPECIAL_BAL
                                                    .Item("RESI_STAIR") = lsRESI_STAIR
                                                    .Item("COMM_STAIR") = lsCOMM_STAIR
                                                    .Item("IND_STAIR") = lsIND_STAIR
                                                    .Item("SPECIAL_STAIR") = lsSPECIAL_STAIR
                                                    .Item("RESI_PASSAGE") = lsRESI_PASSAGE
                                                    .Item("COMM_PASSAGE") = lsCOMM_PASSAGE
                                                    .Item("IND_PASSAGE") = lsIND_PASSAGE
                                                    .Item("SPECIAL_PASSAGE") = lsSPECIAL_PASSAGE
                                                    .Item("RESI_HARDSHIP") = lsRESI_HARDSHIP
                                                    .Item("COMM_HARDSHIP") = lsCOMM_HARDSHIP
                                                    .Item("IND_HARDSHIP") = lsIND_HARDSHIP
                                                    .Item("SPECIAL_HARDSHIP") = lsSPECIAL_HARDSHIP
                                                    .Item("RESI_LIFTMACHINE") = lsRESI_LIFTMACHINE
                                                    .Item("COMM_LIFTMACHINE") = lsCOMM_LIFTMACHINE
                                                    .Item("IND_LIFTMACHINE") = lsIND_LIFTMACHINE
                                                    .Item("SPECIAL_LIFTMACHINE") = lsSPECIAL_LIFTMACHINE
                                                    .Item("RESI_BASEMENT") = lsRESI_BASEMENT
                                                    .Item("COMM_BASEMENT") = lsCOMM_BASEMENT
                                                    .Item("IND_BASEMENT") = lsIND_BASEMENT
                                                    .Item("SPECIAL_BASEMENT") = lsSPECIAL_BASEMENT
                                                    ' PROF_OFF again comes from inside PROP_FSI. It is
                                                    ' Nothing when the detail has no PROP_FSI or no
                                                    ' PROF_OFF entry within it.
                                                    .Item("PROF_OFF") = lsPROF_OFF
                                                    ' The five accepted field names and their handling
                                                    ' are the same as in the MARGIN branch. Names are
                                                    ' upper-cased before matching.
                                                    For Each objChildNode3 In objChildNode2.childNodes
                                                        ' Cleared for each field, so only the field being
                                                        ' tested decides whether it is written.
                                                        lbIsWriteNodeData = False
                                                        Select Case UCase(objChildNode3.nodeName)
                                                            Case "PWORKNAME"
                                                                lbIsWriteNodeData = True
                                                            Case "FRONT"
                                                                lbIsWriteNodeData = True
                                                            Case "SIDE1"
                                                                lbIsWriteNodeData = True
                                                            Case "SIDE2"
                                                                lbIsWriteNodeData = True
                                                            Case "REAR"
                                                                lbIsWriteNodeData = True
                                                        End Select
                                                        If lbIsWriteNodeData = True Then
                                                            If UCase(objChildNode3.nodeName) = "PWORKNAME" Then
                                                                ' PWORKNAME fills NAME_OF_PWORK. An entry without it
                                                                ' leaves that column at the row's default.
                                                                .Item("NAME_OF_PWORK") = objChildNode3.text
                                                            Else
                                                                ' The upper-cased tag names the column, so only
                                                                ' FRONT, SIDE1, SIDE2 and REAR get here.
                                                                .Item(UCase(objChildNode3.nodeName)) = objChildNode3.text
                                                            End If
                                                        End If
                                                    Next
                                                    ' Added, then accepted below, so these rows show as
                                                    ' Unchanged like every other row this method adds.
                                                    rsBuildingDetails.Rows.Add(objDataRow)
                                                    .AcceptChanges()
                                                End With
                                            Next
                                        End If
                                    End If
                            End Select
                        Next
                End Select
            Next
        End With
        '---------------------------------------------------------------
        'Arranging return values
        '---------------------------------------------------------------
        pvBldgCount = rsBuildingDetails.Rows.Count
        ' These names identify the two tables in the returned DataSet. Any caller that looks
        ' the tables up by name depends on them.
        rsPlotDetails.TableName = "PLOTDETAILS"
        ' The building table is named after all detail rows have been added, so the rename does
        ' not affect how the rows were built.
        rsBuildingDetails.TableName = "BUILDINGDETAILS"
        ' Tables.Add raises an error if a table already belongs to another DataSet.
        objDataSet.Tables.Add(rsPlotDetails)
        ' The building table is added second. A caller reading Tables by index finds PLOTDETAILS
        ' at 0 and BUILDINGDETAILS at 1.
        objDataSet.Tables.Add(rsBuildingDetails)
        ' The returned set holds the same table objects that rsPlotDetails and rsBuildingDetails
        ' still refer to. A later change through those fields therefore shows in this DataSet as
        ' well.
        Return objDataSet
    End Function

End Class
