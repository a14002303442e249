' Edits and reads one MSXML DOM document held in memory. Callers set XMLFilePath and call LoadXML;
' then addNode and RemoveNode change the document, and SaveXML writes it back to the same path.
' addNode, RemoveNode and SaveXML do nothing while the load flag is False. Each call to addNode,
' GetNodeText or RemoveNode first resets objRoot from the document element, so nothing carries
' over between calls except objXML, the flag and the two name filters. readBuildingDetailsLORRETOR
' walks building, work and floor elements and sums the flat area attributes into one DataTable row
' per floor, returned in a DataSet. Most failures are swallowed and reported through the return
' value.
Imports System.Xml
Imports MSXML2
Partial Public Class clsXML
    ''' <summary>
    ''' Holds the last element that addNode created with an ID attribute; it is only scratch between
    ''' creating and placing that element.
    ''' </summary>
    Private objPerson As Object
    ''' <summary>
    ''' The single document that every method reads and edits; changes stay in memory until SaveXML.
    ''' </summary>
    Private objXML As New MSXML2.DOMDocument
    Private msXMLPath As String
    ''' <summary>
    ''' Working root for the current call, reassigned at the start of addNode, GetNodeText and
    ''' RemoveNode and possibly narrowed by msRootNodeName inside addNode.
    ''' </summary>
    Private objRoot As IXMLDOMElement
    Private mbFileExists As Boolean

    ''' <summary>
    ''' Of these tables, only rsBuildingFloorDetails is read or written in the code here.
    ''' </summary>
    Private rsPlotDetails As System.Data.DataTable
    Private rsBuildingDetails As System.Data.DataTable
    Private rsDiscretion As System.Data.DataTable
    Private rsAreaDetails As System.Data.DataTable
    Private rsBuildingDetailsAMC As System.Data.DataTable
    Private rsPropoertyTax As System.Data.DataTable
    Private rsBuildingHead As System.Data.DataTable
    Private rsOccupationDetails As System.Data.DataTable
    Private rsBuildingFloorDetails As System.Data.DataTable
    Private rsResiFlatDetails As System.Data.DataTable
    Private rsShopsDetails As System.Data.DataTable
    Private rsOfficesDetails As System.Data.DataTable
    Private rsProfessionalOfficesDetails As System.Data.DataTable
    ''' <summary>
    ''' Both filters are compared with upper-cased node names, so they match only when held in upper
    ''' case; a blank or Nothing value turns the filter off.
    ''' </summary>
    Private msRootNodeName As String
    Private msInsertBefore As String
    Private dtPaymentDetailsAMC As DataTable

    ''' <summary>
    ''' LoadXML returns no value. If load raises, the assignment never happens and the flag keeps
    ''' its earlier value.
    ''' </summary>
    Public Function LoadXML()
        Try
            ' addNode, RemoveNode and SaveXML rely only on this flag, which is False when the
            ' file can't be read or parsed.
            mbFileExists = objXML.load(msXMLPath)
        Catch ex As Exception
        Finally
        End Try
    End Function

    ''' <summary>
    ''' The same path is used by LoadXML to read and by SaveXML to write, so it must be set before
    ''' either call.
    ''' </summary>
    Public Property XMLFilePath() As String
        Get
            XMLFilePath = msXMLPath
        End Get
        Set(ByVal Value As String)
            msXMLPath = Value
        End Set
    End Property

    ''' <summary>
    ''' Updates the text of an existing node or creates one. It does nothing unless LoadXML has
    ''' run. Returns True once done and False when it raises, as SaveXML does. "ROOT" and "NA"
    ''' act as markers for "document root" and "not given".
    ''' </summary>
    Public Function addNode(ByVal psNodeName As String, _
                ByVal psNodeText As String, _
                Optional ByVal psParentNode As String = "ROOT", _
                Optional ByVal psID As String = "NA", _
                 Optional ByVal pbIsChild As Boolean = False, _
                 Optional ByVal psParentNodeOfParent As String = "NA", _
                 Optional ByVal psAttributeOfParentNode As String = "NA", _
                 Optional ByVal psElementAttributeName As String = "Name")

        Try
            Dim liCounter As Integer
            Dim liCount As Integer
            Dim lbFound As Integer
            Dim liSubCounter As Integer

            Dim lIXMLNode As IXMLDOMNode
            Dim lIXMLParentNodeList As IXMLDOMNodeList
            Dim lIXMLParentNode As IXMLDOMNode
            Dim liXMLTmpChildNode As IXMLDOMNode
            Dim lIXMLTmpNode As IXMLDOMNode
            Dim liXMLDomNode As IXMLDOMNode
            Dim liXMLTmpParentNodeOfParent As IXMLDOMNode
            Dim liXMLTmpInsertBeforeNode As IXMLDOMNode
            Dim lIXMLElement As IXMLDOMElement


            ' Leaving here, before the result is set, returns Nothing rather than True or False.
            If Not mbFileExists Then Exit Function
            ' The result is set to True up front, so every later exit, including the Exit Function
            ' in the ROOT branch, reports success unless the Catch runs.
            addNode = True

            ' objRoot is reset on each call so that an earlier narrowing by msRootNodeName does
            ' not stack.
            objRoot = objXML.documentElement

            ' When several children match, the last one wins. If none matches, objRoot becomes
            ' Nothing, the next lookup raises and the call returns False.
            If Len(Trim(msRootNodeName)) Then
                For Each liXMLTmpChildNode In objRoot.childNodes
                    If UCase(liXMLTmpChildNode.nodeName) = msRootNodeName Then
                        liXMLDomNode = liXMLTmpChildNode
                    End If
                Next
                objRoot = liXMLDomNode
            End If

            ' The insert-before node is used only when a new node goes under the root, and again
            ' the last matching child wins.
            If Len(Trim(msInsertBefore)) Then
                For Each liXMLTmpChildNode In objRoot.childNodes
                    If UCase(liXMLTmpChildNode.nodeName) = msInsertBefore Then
                        liXMLTmpInsertBeforeNode = liXMLTmpChildNode
                    End If
                Next
            End If

            ' getElementsByTagName searches all descendants, not just children. With the default
            ' "ROOT" it finds only elements literally named ROOT, and the list is ignored in the
            ' ROOT branch below.
            lIXMLParentNodeList = objRoot.getElementsByTagName(psParentNode)

            ' With a grandparent name given, the list is replaced by every element of that name.
            ' With an attribute value also given, it becomes the children of the last such element
            ' whose first attribute text equals that value.
            If psParentNodeOfParent <> "NA" Then
                lIXMLParentNodeList = objRoot.getElementsByTagName(psParentNodeOfParent)
                For Each liXMLTmpParentNodeOfParent In lIXMLParentNodeList
                    If psAttributeOfParentNode <> "NA" Then
                        ' An element with no attributes makes item(0) Nothing, so .text raises and
                        ' the call returns False.
                        If liXMLTmpParentNodeOfParent.attributes.item(0).text = psAttributeOfParentNode Then
                            lIXMLParentNodeList = liXMLTmpParentNodeOfParent.childNodes
                        End If
                    End If
                Next
            End If
            'try to find the node
            'if it is found update it else add node
            liCount = lIXMLParentNodeList.length
            lbFound = 0
            'Added to find whether Node is available in XML-Root Node
            If psParentNode = "ROOT" Then
                lIXMLTmpNode = objRoot
                For liSubCounter = 0 To lIXMLTmpNode.childNodes.length - 1
                    If lIXMLTmpNode.childNodes.item(liSubCounter).nodeName = psNodeName Then
                        lbFound = 1
                    End If
                Next
            Else
                ' Each candidate parent's children are scanned. The last child that matches by
                ' name and, when given, by ID is the one kept.
                For liCounter = 0 To liCount - 1
                    lIXMLTmpNode = lIXMLParentNodeList.item(liCounter)

                    For liSubCounter = 0 To lIXMLTmpNode.childNodes.length - 1
                        If lIXMLTmpNode.childNodes.item(liSubCounter).nodeName = psNodeName Then
                            'if id is given then a search for the id is done
                            If psID <> "NA" Then
                                ' With pbIsChild set, the ID is read from the child's own first
                                ' attribute; otherwise it is read from the parent's first
                                ' attribute.
                                If pbIsChild Then
                                    If lIXMLTmpNode.childNodes.item(liSubCounter).attributes.item(0).text = psID Then
                                        lbFound = 1
                                        lIXMLNode = lIXMLTmpNode.childNodes.item(liSubCounter)
                                    End If
                                Else
                                    If lIXMLTmpNode.attributes.item(0).text = psID Then
                                        lbFound = 1
                                        lIXMLNode = lIXMLTmpNode.childNodes.item(liSubCounter)
                                    End If
                                End If
                            Else
                                ' A match without an ID leaves lIXMLNode Nothing, so the update
                                ' uses the first element of that name anywhere under objRoot.
                                lbFound = 1
                            End If
                        End If
                    Next
                Next
            End If


            If lbFound = 0 Then

                If psParentNode = "ROOT" Then
                    lIXMLNode = objXML.createNode(1, psNodeName, "")
                    lIXMLNode.text = psNodeText

                    ' With an ID, the text element just built is dropped and replaced by an
                    ' element that carries only the ID attribute, so psNodeText is not stored.
                    If psID <> "NA" Then

                        '***For Dynamically forming a nodes and adding an Id 
                        objPerson = objXML.createElement(psNodeName)
                        objPerson.setAttribute(psElementAttributeName, psID)
                        lIXMLNode = objXML.documentElement.appendChild(objPerson)

                    End If
                    ' insertBefore moves the node out of the document element, where appendChild
                    ' had put it, and into objRoot.
                    If IsReference(liXMLTmpInsertBeforeNode) Then
                        objRoot.insertBefore(lIXMLNode, liXMLTmpInsertBeforeNode)
                    Else
                        ' Index length is one past the last child, so item returns Nothing and
                        ' insertBefore appends at the end.
                        objRoot.insertBefore(lIXMLNode, objRoot.childNodes.item(objRoot.childNodes.length))
                    End If
                    Exit Function
                ElseIf psID <> "NA" And pbIsChild = True Then
                    ' The parent is the first element of that name in document order. The new
                    ' element carries the ID attribute and no text.
                    lIXMLParentNode = objRoot.getElementsByTagName(psParentNode).item(0)


                    '***For Dynamically forming a nodes and adding an Id 
                    objPerson = objXML.createElement(psNodeName)
                    objPerson.setAttribute(psElementAttributeName, psID)
                    lIXMLNode = objXML.documentElement.appendChild(objPerson)

                    lIXMLNode = lIXMLParentNode.appendChild(lIXMLNode)

                Else
                    ' The parent defaults to the first element of that name, then is replaced by
                    ' the first one whose first attribute equals psID; with no such element, the
                    ' default stands.
                    If psID <> "NA" And pbIsChild = False Then
                        lIXMLParentNode = objRoot.getElementsByTagName(psParentNode).item(0)
                        If psParentNodeOfParent <> "NA" Then
                            ' This only writes the name to debug output and does not affect the
                            ' result.
                            Debug.Print(liXMLTmpParentNodeOfParent.nodeName)
                        End If
                        For Each lIXMLElement In objRoot.getElementsByTagName(psParentNode)
                            If lIXMLElement.attributes.item(0).text = psID Then
                                lIXMLParentNode = lIXMLElement
                                GoTo FoundNode
                            End If
                        Next

                    Else
                        ' Without an ID, the parent is the first element of that name unless the
                        ' grandparent filter below finds a child with that exact name, in which
                        ' case the last such child is used.
                        lIXMLParentNode = objRoot.getElementsByTagName(psParentNode).item(0)
                        If psParentNodeOfParent <> "NA" Then
                            lIXMLParentNodeList = objRoot.getElementsByTagName(psParentNodeOfParent)
                            For Each liXMLTmpParentNodeOfParent In lIXMLParentNodeList
                                If psAttributeOfParentNode <> "NA" Then
                                    If liXMLTmpParentNodeOfParent.attributes.item(0).text = psAttributeOfParentNode Then
                                        lIXMLParentNodeList = liXMLTmpParentNodeOfParent.childNodes
                                    End If
                                End If
                            Next
                            For Each liXMLTmpParentNodeOfParent In lIXMLParentNodeList
                                If liXMLTmpParentNodeOfParent.nodeName = psParentNode Then
                                    lIXMLParentNode = liXMLTmpParentNodeOfParent
                                End If
                            Next
                        End If
                    End If
FoundNode:
                    ' Example: addNode("AREA", "120", "PLOT") on a document with one PLOT that has
                    ' no AREA child appends <AREA>120</AREA> to it. A second call with "130" finds
                    ' the node and sets the first AREA under objRoot to 130.
                    lIXMLNode = objXML.createNode(1, psNodeName, "")
                    lIXMLNode.text = psNodeText
                    ' A Nothing parent raises here, and the Catch leaves the document as it
                    ' was and answers False.
                    lIXMLNode = lIXMLParentNode.appendChild(lIXMLNode)
                End If
            Else
                'modified ON 27/AUG/2004 for AMC
                'It will search even if the node is exist and update data
                ' A node matched by ID is updated where it was found.
                If lIXMLNode Is Nothing Then lIXMLNode = objRoot.getElementsByTagName(psNodeName).item(0)
                ' Setting text replaces everything the node held, child elements included, with a
                ' single text node.
                lIXMLNode.text = psNodeText

            End If

        Catch ex As Exception
            addNode = False
        Finally
        End Try
    End Function

    ''' <summary>
    ''' GetNodeText does not check the load flag and has no Try, so an empty document or a missing
    ''' element makes errors reach the caller.
    ''' </summary>
    Public Function GetNodeText(ByVal psNodeName As String, Optional ByVal psParentNode As String = "ROOT", Optional ByRef msAttributes As String = "") As String
        Dim liCounter As Integer
        Dim liCount As Integer
        Dim msNodeText As String

        msNodeText = ""

        ' This reset drops any msRootNodeName narrowing, so the search covers the whole document
        ' element.
        objRoot = objXML.documentElement
        Dim lIXMLParentNodeList As IXMLDOMNodeList

        ' getElementsByTagName returns descendants only, so the default "ROOT" matches nothing
        ' unless some descendant is named ROOT, and the result is then "".
        lIXMLParentNodeList = objRoot.getElementsByTagName(psParentNode)

        liCount = lIXMLParentNodeList.length

        ' Only the first parent of that name is searched, and only its direct children, with a
        ' case-sensitive name match.
        If liCount > 0 Then
            Dim liXMLTmpParentNodeOfParent As IXMLDOMNode
            Dim liXMLTmpNode As IXMLDOMNode

            liXMLTmpParentNodeOfParent = lIXMLParentNodeList.item(0)
            ' When several children match, the last one's text is returned.
            For liCounter = 0 To liXMLTmpParentNodeOfParent.childNodes.length - 1
                liXMLTmpNode = liXMLTmpParentNodeOfParent.childNodes.item(liCounter)

                If liXMLTmpNode.nodeName = psNodeName Then
                    msNodeText = liXMLTmpNode.text
                    ' msAttributes receives the first attribute of a matching child. If that child
                    ' has none, the value passed in, or one set by an earlier match, stays.
                    If liXMLTmpNode.attributes.length > 0 Then
                        msAttributes = liXMLTmpNode.attributes.item(0).text
                    End If
                End If


            Next

        End If

        ' Returns "" when no parent or no matching child is found.
        GetNodeText = msNodeText
    End Function

    ''' <summary>
    ''' RemoveNode returns no value and reports no failure; the change lasts only once SaveXML is
    ''' called.
    ''' </summary>
    Public Function RemoveNode(ByVal psNodeName As String)

        Try
            If Not mbFileExists Then Exit Function


            objRoot = objXML.documentElement

            Dim lIXMLNode As IXMLDOMNode
            Dim lIXMLParentNode As IXMLDOMNode

            ' Only the first element of that name in document order under the document element is
            ' removed.
            lIXMLNode = objRoot.getElementsByTagName(psNodeName).item(0)

            ' When no element matches, item(0) is Nothing, this line raises, and the Catch leaves
            ' the document unchanged.
            lIXMLParentNode = lIXMLNode.parentNode
            lIXMLNode = lIXMLParentNode.removeChild(lIXMLNode)

        Catch ex As Exception
        Finally
        End Try
    End Function


    Public Function SaveXML()
        Try
            ' With the flag False, the result stays Nothing, neither True nor False.
            If Not mbFileExists Then Exit Function
            ' Writes back to the same path it was loaded from. Returns True once saved and
            ' False when the save raises.
            objXML.save(msXMLPath)
            SaveXML = True
        Catch ex As Exception
            SaveXML = False
        Finally
        End Try

    End Function

    ''' <summary>
    ''' There is no Try, so a missing element, a missing attribute or a non-numeric work count
    ''' raises to the caller.
    ''' </summary>
    Public Function readBuildingDetailsLORRETOR(ByVal psNodeName As String, ByRef pvBldgCount As Object) As System.Data.DataSet
        ' Rows are added to rsBuildingFloorDetails below, and that table needs the columns
        ' BUILDINGNO through BuildingName; this method does not create it itself.
        Call CreateRecordSetForFloorDetails()
        Dim liCount As Integer
        Dim lsFloorFromDb As String
        Dim liNoOfFloorWorking As Integer
        Dim lsFloorName As String
        Dim lsPWorkNo As String
        Dim lsBuildingName As String
        Dim liCounterForFlat As Integer

        Dim lIXMLCurrentBuildingNode As IXMLDOMNode
        Dim lIXMLCurrentPWorkNode As IXMLDOMNode
        Dim lIXMLCurrentFloorNode As IXMLDOMNode
        Dim lIXMLCurrentFlatNode As IXMLDOMNode
        Dim lIXMLCurrentSubFloorNode As IXMLDOMNode
        Dim lIXMLCurrentUnitNode As IXMLDOMNode
        Dim lRow As System.Data.DataRow

        Dim lsNodeName As String
        Dim lsNodeName1 As String
        Dim lsNodeName2 As String
        Dim lsNodeNameFlat As String
        Dim lsNodeNameFloor As String
        Dim lsNodeNamePROF_Office As String
        Dim lsNodeNameRESI_FLAT As String
        Dim lsNodeNameShop As String
        Dim lsNodeNameOffice As String
        Dim lsNodeNameNON_RESI_FLAT As String

        Dim lfPropArea As Double
        Dim lfCarpetArea As Double
        Dim lfBuiltUpArea As Double
        Dim lfBalconyArea As Double
        Dim lfTotalTerraceArea As Double


        liCount = 0
        ' The search covers the whole document and ignores msRootNodeName. If nothing matches, the
        ' For Each on Nothing raises.
        Dim lIXMLNodeFLoorDetails As IXMLDOMNode = objXML.getElementsByTagName(psNodeName).item(0)

        lRow = Nothing
        With rsBuildingFloorDetails
            ' Only direct children named BUILDING, in any letter case, are read; the building name
            ' is their first attribute.
            For Each lIXMLCurrentBuildingNode In lIXMLNodeFLoorDetails.childNodes
                lsNodeName = UCase(lIXMLCurrentBuildingNode.nodeName)

                If (lsNodeName = "BUILDING") Then
                    lsBuildingName = lIXMLCurrentBuildingNode.attributes.item(0).text
                    For Each lIXMLCurrentPWorkNode In lIXMLCurrentBuildingNode.childNodes
                        lsNodeName1 = UCase(lIXMLCurrentPWorkNode.nodeName)
                        ' CInt raises on non-numeric text. The count is not reset between
                        ' buildings, so a building with no NO_OF_PWORK before its PWORK uses the
                        ' previous building's count.
                        If lsNodeName1 = "NO_OF_PWORK" Then
                            liNoOfFloorWorking = CInt(lIXMLCurrentPWorkNode.text)
                        ElseIf lsNodeName1 = "PWORK" Then
                            ' A PWORK is skipped unless the most recent count is above zero.
                            If (liNoOfFloorWorking > 0) Then
                                ' A blank first attribute keeps the work number from the previous
                                ' PWORK.
                                If Trim(lIXMLCurrentPWorkNode.attributes.item(0).text) <> "" Then
                                    lsPWorkNo = lIXMLCurrentPWorkNode.attributes.item(0).text
                                End If
                                For Each lIXMLCurrentFloorNode In lIXMLCurrentPWorkNode.childNodes
                                    lsNodeName2 = UCase(lIXMLCurrentFloorNode.nodeName)
                                    If lsNodeName2 = "PWORKNAME" Then
                                        lsFloorFromDb = lIXMLCurrentFloorNode.text
                                    ElseIf (lsNodeName2 = "FLOOR") Then
                                        ' Totals restart for each FLOOR, but the floor name does
                                        ' not, so a FLOOR with no NAME reuses the previous name.
                                        lfPropArea = 0
                                        lfCarpetArea = 0
                                        lfBuiltUpArea = 0
                                        lfBalconyArea = 0
                                        lfTotalTerraceArea = 0
                                        liCounterForFlat = 0
                                        For Each lIXMLCurrentSubFloorNode In lIXMLCurrentFloorNode.childNodes
                                            lsNodeNameFloor = UCase(lIXMLCurrentSubFloorNode.nodeName)
                                            If (lsNodeNameFloor = "NAME") Then
                                                lsFloorName = lIXMLCurrentSubFloorNode.text
                                            ElseIf (lsNodeNameFloor = "RESI_FLAT") Then
                                                For Each lIXMLCurrentFlatNode In lIXMLCurrentSubFloorNode.childNodes
                                                    lsNodeNameRESI_FLAT = UCase(lIXMLCurrentFlatNode.nodeName)
                                                    If (lsNodeNameRESI_FLAT = "FLAT") Then
                                                        ' Areas come by attribute position, not by name: the
                                                        ' second to sixth attributes are property, carpet,
                                                        ' built-up, balcony and terrace, and the first is
                                                        ' ignored. Val reads a leading number and gives 0
                                                        ' for text that is not numeric.
                                                        lfPropArea = lfPropArea + Val(lIXMLCurrentFlatNode.attributes.item(1).text)
                                                        lfCarpetArea = lfCarpetArea + Val(lIXMLCurrentFlatNode.attributes.item(2).text)
                                                        lfBuiltUpArea = lfBuiltUpArea + Val(lIXMLCurrentFlatNode.attributes.item(3).text)
                                                        lfBalconyArea = lfBalconyArea + Val(lIXMLCurrentFlatNode.attributes.item(4).text)
                                                        lfTotalTerraceArea = lfTotalTerraceArea + Val(lIXMLCurrentFlatNode.attributes.item(5).text)
                                                        liCounterForFlat = liCounterForFlat + 1
                                                    End If
                                                Next
                                            ElseIf lsNodeNameFloor = "NON_RESI_FLAT" Then
                                                For Each lIXMLCurrentFlatNode In lIXMLCurrentSubFloorNode.childNodes
                                                    lsNodeNameNON_RESI_FLAT = UCase(lIXMLCurrentFlatNode.nodeName)
                                                    ' Non-residential flats, directly or inside OFFICE,
                                                    ' SHOP or PROF_OFFICE, add only the second to fifth
                                                    ' attributes; terrace area is left as it was.
                                                    If (lsNodeNameNON_RESI_FLAT = "FLAT") Then
                                                        lfPropArea = lfPropArea + Val(lIXMLCurrentFlatNode.attributes.item(1).text)
                                                        lfCarpetArea = lfCarpetArea + Val(lIXMLCurrentFlatNode.attributes.item(2).text)
                                                        lfBuiltUpArea = lfBuiltUpArea + Val(lIXMLCurrentFlatNode.attributes.item(3).text)
                                                        lfBalconyArea = lfBalconyArea + Val(lIXMLCurrentFlatNode.attributes.item(4).text)
                                                        lfTotalTerraceArea = lfTotalTerraceArea
                                                        liCounterForFlat = liCounterForFlat + 1
                                                    ElseIf (lsNodeNameNON_RESI_FLAT = "OFFICE") Then
                                                        For Each lIXMLCurrentUnitNode In lIXMLCurrentFlatNode.childNodes
                                                            lsNodeNameOffice = UCase(lIXMLCurrentUnitNode.nodeName)
                                                            If (lsNodeNameOffice = "FLAT") Then
                                                                lfPropArea = lfPropArea + Val(lIXMLCurrentUnitNode.attributes.item(1).text)
                                                                lfCarpetArea = lfCarpetArea + Val(lIXMLCurrentUnitNode.attributes.item(2).text)
                                                                lfBuiltUpArea = lfBuiltUpArea + Val(lIXMLCurrentUnitNode.attributes.item(3).text)
                                                                lfBalconyArea = lfBalconyArea + Val(lIXMLCurrentUnitNode.attributes.item(4).text)
                                                                lfTotalTerraceArea = lfTotalTerraceArea
                                                                liCounterForFlat = liCounterForFlat + 1
                                                            End If
                                                        Next
                                                    ElseIf (lsNodeNameNON_RESI_FLAT = "SHOP") Then
                                                        For Each lIXMLCurrentUnitNode In lIXMLCurrentFlatNode.childNodes
                                                            lsNodeNameShop = UCase(lIXMLCurrentUnitNode.nodeName)
                                                            If (lsNodeNameShop = "FLAT") Then
                                                                lfPropArea = lfPropArea + Val(lIXMLCurrentUnitNode.attributes.item(1).text)
                                                                lfCarpetArea = lfCarpetArea + Val(lIXMLCurrentUnitNode.attributes.item(2).text)
                                                                lfBuiltUpArea = lfBuiltUpArea + Val(lIXMLCurrentUnitNode.attributes.item(3).text)
                                                                lfBalconyArea = lfBalconyArea + Val(lIXMLCurrentUnitNode.attributes.item(4).text)
                                                                lfTotalTerraceArea = lfTotalTerraceArea
                                                                liCounterForFlat = liCounterForFlat + 1
                                                            End If
                                                        Next
                                                    ElseIf (lsNodeNameNON_RESI_FLAT = "PROF_OFFICE") Then
                                                        For Each lIXMLCurrentUnitNode In lIXMLCurrentFlatNode.childNodes
                                                            lsNodeNamePROF_Office = UCase(lIXMLCurrentUnitNode.nodeName)
                                                            If (lsNodeNamePROF_Office = "FLAT") Then
                                                                lfPropArea = lfPropArea + Val(lIXMLCurrentUnitNode.attributes.item(1).text)
                                                                lfCarpetArea = lfCarpetArea + Val(lIXMLCurrentUnitNode.attributes.item(2).text)
                                                                lfBuiltUpArea = lfBuiltUpArea + Val(lIXMLCurrentUnitNode.attributes.item(3).text)
                                                                lfBalconyArea = lfBalconyArea + Val(lIXMLCurrentUnitNode.attributes.item(4).text)
                                                                lfTotalTerraceArea = lfTotalTerraceArea
                                                                liCounterForFlat = liCounterForFlat + 1
                                                            End If
                                                        Next

                                                    End If
                                                Next
                                            ElseIf (lsNodeNameFloor = "IND_FLAT") Then
                                                ' IND_FLAT flats add all five areas, as RESI_FLAT
                                                ' flats do.
                                                For Each lIXMLCurrentFlatNode In lIXMLCurrentSubFloorNode.childNodes
                                                    lsNodeNameFlat = UCase(lIXMLCurrentFlatNode.nodeName)
                                                    If (lsNodeNameFlat = "FLAT") Then
                                                        lfPropArea = lfPropArea + Val(lIXMLCurrentFlatNode.attributes.item(1).text)
                                                        lfCarpetArea = lfCarpetArea + Val(lIXMLCurrentFlatNode.attributes.item(2).text)
                                                        lfBuiltUpArea = lfBuiltUpArea + Val(lIXMLCurrentFlatNode.attributes.item(3).text)
                                                        lfBalconyArea = lfBalconyArea + Val(lIXMLCurrentFlatNode.attributes.item(4).text)
                                                        lfTotalTerraceArea = lfTotalTerraceArea + Val(lIXMLCurrentFlatNode.attributes.item(5).text)
                                                        liCounterForFlat = liCounterForFlat + 1
                                                    End If
                                                Next

                                            End If
                                        Next

                                        ' Example: a FLOOR named First with RESI_FLAT flats
                                        ' (x,100,80,90,5,10) and (x,50,40,45,0,0) plus a SHOP flat
                                        ' (x,30,25,28,2,7) gives property area 180, carpet 145,
                                        ' built-up 163, balcony 7, terrace 10 and 3 units.
                                        lRow = .NewRow
                                        lRow.BeginEdit()
                                        lRow("BUILDINGNO") = lsPWorkNo
                                        lRow("FLOORNAME") = lsFloorName
                                        lRow("TOTALPROPAREA") = lfPropArea
                                        lRow("TOTALCARPETAREA") = lfCarpetArea
                                        lRow("TOTALBUAAREA") = lfBuiltUpArea
                                        lRow("TOTALBALCONYAREA") = lfBalconyArea
                                        lRow("TotalTerraceArea") = lfTotalTerraceArea
                                        lRow("TotalNoOFUnits") = liCounterForFlat
                                        lRow("BuildingName") = lsBuildingName
                                        rsBuildingFloorDetails.Rows.Add(lRow)
                                        ' AcceptChanges marks the new row Unchanged, so it will
                                        ' not appear among the added rows for GetChanges or a
                                        ' DataAdapter update.
                                        lRow.AcceptChanges()

                                    End If
                                Next

                            End If
                        End If
                    Next

                End If
            Next
        End With
        ' This is the table's row count, which grows by one per FLOOR, not per building.
        pvBldgCount = rsBuildingFloorDetails.Rows.Count

        rsBuildingFloorDetails.TableName = "BUILDINGFLOORDETAILS"
        readBuildingDetailsLORRETOR = New DataSet
        ' A DataTable can belong to only one DataSet, so this Add raises if the same table object
        ' was already placed in a DataSet by an earlier call.
        readBuildingDetailsLORRETOR.Tables.Add(rsBuildingFloorDetails)
    End Function

End Class
