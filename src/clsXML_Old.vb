' Wraps one MSXML DOMDocument loaded from a file path: XMLFilePath must be set, then LoadXML
' parses it and records in mbFileExists whether that worked. addNode, RemoveNode and SaveXML do
' nothing unless mbFileExists is True, while GetNodeText and readBuildingDetailsLORRETOR read the
' DOM without that check. addNode reads msRootNodeName and msInsertBefore to narrow where it
' searches and where a new top-level node goes. Edits stay in memory until SaveXML writes them
' back to the path they were loaded from. readBuildingDetailsLORRETOR walks BUILDING and FLOOR
' elements and returns one DataTable row per floor with summed flat areas.
Imports MSXML2

Partial Public Class clsXML_Old
    ''' <summary>
    ''' Holds the last element that addNode created with an ID attribute, before it is attached.
    ''' </summary>
    Private objPerson As Object
    ''' <summary>
    ''' Created with the class and reused, so every LoadXML call replaces the content of the same
    ''' document.
    ''' </summary>
    Private objXML As New MSXML2.DOMDocument
    Private msXMLPath As String

    ''' <summary>
    ''' Reassigned by addNode, GetNodeText and RemoveNode on each call; addNode may narrow it to a
    ''' child of the document element.
    ''' </summary>
    Private objRoot As MSXML2.IXMLDOMElement
    ''' <summary>
    ''' Set only by LoadXML; False until a load parses, and it gates addNode, RemoveNode and
    ''' SaveXML.
    ''' </summary>
    Private mbFileExists As Boolean

    Private rsPlotDetails As DataTable
    Private rsBuildingDetails As DataTable
    Private rsDiscretion As DataTable
    Private rsAreaDetails As DataTable
    Private rsBuildingDetailsAMC As DataTable
    Private rsPropoertyTax As DataTable
    Private rsBuildingHead As DataTable
    Private rsOccupationDetails As DataTable
    ''' <summary>
    ''' Target of readBuildingDetailsLORRETOR, which writes the BUILDINGNO, FLOORNAME, area and unit
    ''' columns into it.
    ''' </summary>
    Private rsBuildingFloorDetails As DataTable
    Private rsResiFlatDetails As DataTable
    Private rsShopsDetails As DataTable
    Private rsOfficesDetails As DataTable
    Private rsProfessionalOfficesDetails As DataTable
    ''' <summary>
    ''' Compared with upper-cased node names, so only an upper-case value can match.
    ''' </summary>
    Private msRootNodeName As String
    ''' <summary>
    ''' Also compared with upper-cased names; it only decides where a new top-level node is inserted
    ''' in addNode.
    ''' </summary>
    Private msInsertBefore As String
    Private dtPaymentDetailsAMC As DataTable

    ''' <summary>
    ''' Must follow setting XMLFilePath. An error raised during the load is swallowed and leaves
    ''' mbFileExists as it was.
    ''' </summary>
    Public Function LoadXML()
        On Error GoTo LoadXML_Err

        ' load returns False for a missing or unparsable file, which keeps later edits and saves
        ' switched off.
        mbFileExists = objXML.load(msXMLPath)
        Exit Function

LoadXML_Err:
    End Function

    ''' <summary>
    ''' The same path is used for loading and saving.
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
    ''' Adds an element psNodeName with text psNodeText under psParentNode, or updates the text
    ''' when a matching element already exists. "NA" means the option is unused. psID is matched
    ''' against the first attribute of an element, never against an attribute by name. Returns
    ''' True once the node is added or updated and False when that raises, as SaveXML does.
    ''' </summary>
    Public Function addNode(ByVal psNodeName As String, ByVal psNodeText As String, Optional ByVal psParentNode As String = "ROOT", Optional ByVal psID As String = "NA", Optional ByVal pbIsChild As Boolean = False, Optional ByVal psParentNodeOfParent As String = "NA", Optional ByVal psAttributeOfParentNode As String = "NA", Optional ByVal psElementAttributeName As String = "Name")
        Dim rootNode As MSXML2.IXMLDOMNode
        Dim newNode As MSXML2.IXMLDOMNode
        Dim newChildNode As MSXML2.IXMLDOMNode
        Dim newParentNode As MSXML2.IXMLDOMNode
        Dim parentNodeList As MSXML2.IXMLDOMNodeList
        Dim parentNode As MSXML2.IXMLDOMNode
        Dim parentOfParentNode As MSXML2.IXMLDOMNode
        Dim iLoop0 As Integer
        Dim iLoop As Integer
        Dim iNOOFparentNodes As Integer
        Dim iCnt As Integer
        Dim objRootNode As DOMDocument
        Dim objChildsOfRoot As MSXML2.IXMLDOMNode
        Dim objRootFound As MSXML2.IXMLDOMNode
        Dim colNodes As MSXML2.IXMLDOMNodeList
        Dim objNode As MSXML2.IXMLDOMNode
        Dim objNextNode As MSXML2.IXMLDOMNode
        Dim objCurrentNode As MSXML2.IXMLDOMElement
        Dim objOneParentsChildNode As MSXML2.IXMLDOMNode
        Dim objCurrentNode2 As MSXML2.IXMLDOMNode
        Dim index As Integer

        On Error GoTo addNode_Err

        ' Without a loaded document the function exits before setting a result.
        If mbFileExists = False Then
            GoTo addNode_Exit
        End If

        ' Each call starts from the document element, so a scope narrowed by an earlier call does
        ' not carry over.
        objRoot = objXML.documentElement()

        ' When msRootNodeName is set, the scope becomes the last direct child of the document
        ' element with that upper-cased name; if none matches, objRoot is Nothing and the next
        ' step raises, which returns False.
        If Len(Trim(msRootNodeName)) <> 0 Then
            For Each objRootFound In objRoot.childNodes
                If UCase(objRootFound.nodeName) = msRootNodeName Then
                    objChildsOfRoot = objRootFound
                End If
            Next
            objRoot = objChildsOfRoot
        End If

        ' The last direct child matching msInsertBefore becomes the insertion point, used only
        ' when adding under ROOT.
        If Len(Trim(msInsertBefore)) <> 0 Then
            For Each objNode In objRoot.childNodes
                If UCase(objNode.nodeName) = msInsertBefore Then
                    objNextNode = objNode
                End If
            Next
        End If


        ' getElementsByTagName searches every descendant of the scope, case-sensitively, not just
        ' its direct children.
        parentNodeList = objRoot.getElementsByTagName(psParentNode)

        ' With a grandparent name, the candidate parents become all child nodes of the last
        ' grandparent whose first attribute equals psAttributeOfParentNode; if none matches, the
        ' grandparent elements themselves are scanned.
        If psParentNodeOfParent <> "NA" Then
            parentNodeList = objRoot.getElementsByTagName(psParentNodeOfParent)
            For Each parentOfParentNode In parentNodeList
                If (psAttributeOfParentNode <> "NA") Then
                    If (parentOfParentNode.attributes.item(0).text = psAttributeOfParentNode) Then
                        parentNodeList = parentOfParentNode.childNodes

                    End If
                End If
            Next
        End If

        iNOOFparentNodes = parentNodeList.length()
        iCnt = 0

        ' "ROOT" means the scope element itself. Any direct child with the same name counts as
        ' existing, and psID is ignored here.
        If psParentNode = "ROOT" Then
            newParentNode = objRoot
            For iLoop = 0 To newParentNode.childNodes.length - 1
                If newParentNode.childNodes.item(iLoop).nodeName = psNodeName Then
                    iCnt = 1
                End If
            Next
        Else
            ' For each candidate parent, a same-named child counts as existing. With an ID,
            ' pbIsChild decides whether the child's or the parent's first attribute must equal
            ' psID, and only then is that child kept for updating.
            For iLoop0 = 0 To iNOOFparentNodes - 1
                newParentNode = parentNodeList.item(iLoop0)
                For iLoop = 0 To newParentNode.childNodes.length - 1
                    If newParentNode.childNodes.item(iLoop).nodeName = psNodeName Then
                        If psID <> "NA" Then
                            If pbIsChild = True Then
                                If (newParentNode.childNodes.item(iLoop).attributes.item(0).text = psID) Then
                                    iCnt = 1
                                    newNode = newParentNode.childNodes.item(iLoop)
                                End If
                            Else
                                If (newParentNode.attributes.item(0).text = psID) Then
                                    iCnt = 1
                                    newNode = newParentNode.childNodes.item(iLoop)
                                End If
                            End If
                        Else
                            iCnt = 1

                        End If
                    End If
                Next iLoop
            Next iLoop0
        End If

        ' iCnt stays 0 only when no existing node matched, so a new node is created.
        If iCnt = 0 Then
            If psParentNode = "ROOT" Then
                ' Node type 1 is an element; it starts with the requested text.
                newNode = objXML.createNode(1, psNodeName, "")
                newNode.text = psNodeText
                ' With an ID the text node is replaced by an empty element carrying the attribute
                ' psElementAttributeName = psID, e.g. addNode("PLOT", "x", "ROOT", "P1") gives
                ' <PLOT Name="P1"/> and the text "x" is dropped.
                If psID <> "NA" Then
                    objPerson = objXML.createElement(psNodeName)
                    objPerson.setAttribute(psElementAttributeName, psID)
                    newNode = objXML.documentElement.appendChild(objPerson)
                End If
                If IsReference(objNextNode) = True Then
                    objRoot.insertBefore(newNode, objNextNode)
                Else
                    ' item at index length is past the end and yields Nothing, and insertBefore
                    ' with no reference node appends, so the node goes last.
                    objRoot.insertBefore(newNode, objRoot.childNodes.item(objRoot.childNodes.length))
                End If
            Else
                ' A child keyed by ID goes under the first element named psParentNode. It is first
                ' appended to the document element, then moved by the second appendChild, and it
                ' gets no text.
                If psID <> "NA" And pbIsChild = True Then
                    newParentNode = objRoot.getElementsByTagName(psParentNode).item(0)

                    objPerson = objXML.createElement(psNodeName)
                    objPerson.setAttribute(psElementAttributeName, psID)
                    newNode = objXML.documentElement.appendChild(objPerson)

                    newNode = newParentNode.appendChild(newNode)
                Else
                    ' With an ID that belongs to the parent, the parent is the first psParentNode
                    ' whose first attribute equals psID, or the first psParentNode when none does.
                    If psID <> "NA" And pbIsChild = False Then
                        newParentNode = objRoot.getElementsByTagName(psParentNode).item(0)

                        If psParentNodeOfParent <> "NA" Then
                            Debug.Print(parentOfParentNode.nodeName)
                        End If

                        For Each objCurrentNode In objRoot.getElementsByTagName(psParentNode)
                            If objCurrentNode.attributes.item(0).text = psID Then
                                newParentNode = objCurrentNode
                                Exit For
                            End If
                        Next
                    Else
                        ' Without an ID, the parent is the first psParentNode. With a grandparent
                        ' filter, it becomes the last child named psParentNode under the matched
                        ' grandparent.
                        newParentNode = objRoot.getElementsByTagName(psParentNode).item(0)

                        If psParentNodeOfParent <> "NA" Then
                            parentNodeList = objRoot.getElementsByTagName(psParentNodeOfParent)
                            For Each parentOfParentNode In parentNodeList
                                If (psAttributeOfParentNode <> "NA") Then
                                    If (parentOfParentNode.attributes.item(0).text = psAttributeOfParentNode) Then
                                        parentNodeList = parentOfParentNode.childNodes
                                    End If
                                End If
                            Next

                            For Each objCurrentNode2 In parentNodeList
                                If objCurrentNode2.nodeName = psParentNode Then
                                    newParentNode = objCurrentNode2
                                End If
                            Next
                        End If
                    End If

                    ' This path is taken for the no-ID case and for an ID that belongs to the
                    ' parent; the new element carries psNodeText.
                    newChildNode = objXML.createNode(1, psNodeName, "")
                    newChildNode.text = psNodeText
                    newChildNode = newParentNode.appendChild(newChildNode)
                End If
            End If
        Else
            ' An existing node matched by ID is updated where it was found. Otherwise the
            ' first element with this name anywhere in the scope gets the text.
            If newNode Is Nothing Then newNode = objRoot.getElementsByTagName(psNodeName).item(0)
            newNode.text = psNodeText
        End If
        ' Reached only when every DOM call succeeded; nothing is saved until SaveXML.
        addNode = True
        Exit Function

' Any DOM error, such as a missing attribute at item(0) or a Nothing parent, lands here.
addNode_Err:
        addNode = False

addNode_Exit:

    End Function

    ''' <summary>
    ''' Needs a loaded document. Unlike addNode, "ROOT" has no special meaning here: it is looked up
    ''' as an element name below the document element.
    ''' </summary>
    Public Function GetNodeText(ByVal psNodeName As String, Optional ByVal psParentNode As String = "ROOT", Optional ByRef msAttributes As String = "") As String
        Dim newNode As MSXML2.IXMLDOMNode
        Dim parentNodeList As MSXML2.IXMLDOMNodeList
        Dim parentNode As MSXML2.IXMLDOMNode
        Dim i0 As Integer
        Dim i As Integer
        Dim iNOOFparentNodes As Integer
        Dim sNodeText As String

        sNodeText = ""
        objRoot = objXML.documentElement()
        parentNodeList = objRoot.getElementsByTagName(psParentNode)
        iNOOFparentNodes = parentNodeList.length()


        ' Only the first matching parent is searched, and only its direct children. When several
        ' children share the name, the last one wins both for the text and for msAttributes.
        If iNOOFparentNodes > 0 Then
            parentNode = parentNodeList.item(0)
            For i = 0 To parentNode.childNodes.length - 1
                newNode = parentNode.childNodes.item(i)
                If newNode.nodeName = psNodeName Then
                    sNodeText = newNode.text
                    If newNode.attributes.length > 0 Then
                        ' msAttributes is ByRef and receives the first attribute's text; it is
                        ' left unchanged when the match has no attributes or nothing matches.
                        msAttributes = newNode.attributes.item(0).text
                    End If
                End If
            Next i
        End If
        ' Returns an empty string when the parent or child is not found.
        GetNodeText = sNodeText
    End Function

    ''' <summary>
    ''' Removes only the first element with that name anywhere below the document element. When
    ''' there is none, the error from the Nothing node is swallowed and nothing changes.
    ''' </summary>
    Public Function RemoveNode(ByVal psNodeName As String)
        Dim objNode As MSXML2.IXMLDOMNode
        Dim objParent As MSXML2.IXMLDOMNode

        On Error GoTo RemoveNode_Err

        If mbFileExists = False Then
            GoTo RemoveNode_Err
        End If

        objRoot = objXML.documentElement()
        ' item(0) yields Nothing when no element matches, which makes the next line raise into the
        ' handler.
        objNode = objRoot.getElementsByTagName(psNodeName).item(0)
        objParent = objNode.parentNode
        objNode = objParent.removeChild(objNode)

        Exit Function

RemoveNode_Err:
    End Function

    Public Function SaveXML()
        On Error GoTo SaveXML_Err

        ' Without a loaded document the function exits without setting a result, so nothing is
        ' written.
        If mbFileExists = False Then
            GoTo SaveXML_Exit
        End If

        ' Overwrites the same path that was loaded. Returns True once saved and False when
        ' the save raises.
        objXML.save(msXMLPath)
        SaveXML = True
        Exit Function
SaveXML_Err:
        SaveXML = False
SaveXML_Exit:
    End Function

    ''' <summary>
    ''' Has no error handler: a missing psNodeName element or a FLAT with fewer attributes than read
    ''' raises to the caller.
    ''' </summary>
    Public Function readBuildingDetailsLORRETOR(ByVal psNodeName As String, ByRef pvBldgCount As Object) As DataSet
        Dim objParent As MSXML2.IXMLDOMNode
        ' This local shadows the class field objRoot, so walking floors here does not change the
        ' scope addNode uses.
        Dim objRoot As MSXML2.IXMLDOMNode
        Dim objChild1 As MSXML2.IXMLDOMNode
        Dim objChild2 As MSXML2.IXMLDOMNode
        Dim objChild3 As MSXML2.IXMLDOMNode
        Dim objChild4 As MSXML2.IXMLDOMNode
        Dim objChild5 As MSXML2.IXMLDOMNode
        Dim iCnt As Integer
        Dim dtFloorDetailsRow As DataRow
        Dim luctotalcoveredareaResi As Double
        Dim luctotalcarpetareaResi As Double
        Dim luctotalarea As Double
        Dim luctotalbalconyarea As Double
        Dim luctotalterracearea As Double
        Dim iJ As Integer

        ' Must come first so rsBuildingFloorDetails exists with the columns written below.
        CreateRecordSetForFloorDetails()
        iCnt = 0

        ' Searches the whole document, the document element included, and uses the first match.
        objParent = objXML.getElementsByTagName(psNodeName).item(0)

        Dim sFloorName As String
        Dim sBuildingNo As String
        Dim sBuildingName As String
        Dim sChild4Val As String

        dtFloorDetailsRow = Nothing

        With rsBuildingFloorDetails
            ' Only BUILDING children are read; any other child of the start element is skipped.
            For Each objChild1 In objParent.childNodes

                Select Case UCase(objChild1.nodeName)
                    Case "BUILDING"


                        ' The building name and number are the first attribute of BUILDING,
                        ' whatever that attribute is called.
                        sBuildingName = objChild1.attributes.item(0).text
                        sBuildingNo = objChild1.attributes.item(0).text
                        For Each objChild2 In objChild1.childNodes
                            objRoot = objChild2
                            ' Only FLOOR children of a building produce rows.
                            Select Case UCase(objRoot.nodeName)
                                Case "FLOOR"

                                    ' Totals and the unit count are reset for each floor, so every
                                    ' row holds that floor's own sums.
                                    luctotalcoveredareaResi = 0.0
                                    luctotalcarpetareaResi = 0.0
                                    luctotalarea = 0.0
                                    luctotalbalconyarea = 0.0
                                    luctotalterracearea = 0.0
                                    iJ = 0

                                    For Each objChild3 In objRoot.childNodes
                                        Select Case UCase(objChild3.nodeName)
                                            Case "NAME"

                                                ' A FLOOR without NAME keeps the name from the
                                                ' previous floor.
                                                sFloorName = objChild3.text

                                            Case "RESI_FLAT"


                                                ' Attributes are read by position, not by name:
                                                ' index 1 covered, 2 carpet, 3 total, 4 balcony, 5
                                                ' terrace; index 0 is not read.
                                                For Each objChild4 In objChild3.childNodes

                                                    sChild4Val = UCase(objChild4.nodeName)

                                                    Select Case sChild4Val

                                                        Case "FLAT"


                                                            ' Val parses the leading number and gives 0 for text
                                                            ' that does not start with one. E.g. two FLATs with
                                                            ' index 1 values "100" and "50.5" give TOTALPROPAREA
                                                            ' 150.5 and TotalNoOFUnits 2.
                                                            luctotalcoveredareaResi = luctotalcoveredareaResi + Val(objChild4.attributes.item(1).text)
                                                            luctotalcarpetareaResi = luctotalcarpetareaResi + Val(objChild4.attributes.item(2).text)
                                                            luctotalarea = luctotalarea + Val(objChild4.attributes.item(3).text)
                                                            luctotalbalconyarea = luctotalbalconyarea + Val(objChild4.attributes.item(4).text)
                                                            luctotalterracearea = luctotalterracearea + Val(objChild4.attributes.item(5).text)
                                                            iJ = iJ + 1

                                                    End Select
                                                Next
                                            ' Under NON_RESI_FLAT a direct FLAT, or a FLAT inside
                                            ' OFFICE, SHOP or PROF_OFFICE, adds four areas and one
                                            ' unit. The terrace total is carried over unchanged,
                                            ' so these flats need no sixth attribute.
                                            Case "NON_RESI_FLAT"


                                                For Each objChild4 In objChild3.childNodes

                                                    sChild4Val = UCase(objChild4.nodeName)

                                                    Select Case sChild4Val

                                                        Case "FLAT"


                                                            luctotalcoveredareaResi = luctotalcoveredareaResi + Val(objChild4.attributes.item(1).text)
                                                            luctotalcarpetareaResi = luctotalcarpetareaResi + Val(objChild4.attributes.item(2).text)
                                                            luctotalarea = luctotalarea + Val(objChild4.attributes.item(3).text)
                                                            luctotalbalconyarea = luctotalbalconyarea + Val(objChild4.attributes.item(4).text)
                                                            luctotalterracearea = luctotalterracearea
                                                            iJ = iJ + 1
                                                        Case "OFFICE"
                                                            For Each objChild5 In objChild4.childNodes
                                                                Select Case UCase(objChild5.nodeName)
                                                                    Case "FLAT"


                                                                        luctotalcoveredareaResi = luctotalcoveredareaResi + Val(objChild5.attributes.item(1).text)
                                                                        luctotalcarpetareaResi = luctotalcarpetareaResi + Val(objChild5.attributes.item(2).text)
                                                                        luctotalarea = luctotalarea + Val(objChild5.attributes.item(3).text)
                                                                        luctotalbalconyarea = luctotalbalconyarea + Val(objChild5.attributes.item(4).text)
                                                                        luctotalterracearea = luctotalterracearea
                                                                        iJ = iJ + 1
                                                                End Select
                                                            Next
                                                        Case "SHOP"
                                                            For Each objChild5 In objChild4.childNodes
                                                                Select Case UCase(objChild5.nodeName)
                                                                    Case "FLAT"


                                                                        luctotalcoveredareaResi = luctotalcoveredareaResi + Val(objChild5.attributes.item(1).text)
                                                                        luctotalcarpetareaResi = luctotalcarpetareaResi + Val(objChild5.attributes.item(2).text)
                                                                        luctotalarea = luctotalarea + Val(objChild5.attributes.item(3).text)
                                                                        luctotalbalconyarea = luctotalbalconyarea + Val(objChild5.attributes.item(4).text)
                                                                        luctotalterracearea = luctotalterracearea
                                                                        iJ = iJ + 1
                                                                End Select
                                                            Next
                                                        Case "PROF_OFFICE"
                                                            For Each objChild5 In objChild4.childNodes
                                                                Select Case UCase(objChild5.nodeName)
                                                                    Case "FLAT"


                                                                        luctotalcoveredareaResi = luctotalcoveredareaResi + Val(objChild5.attributes.item(1).text)
                                                                        luctotalcarpetareaResi = luctotalcarpetareaResi + Val(objChild5.attributes.item(2).text)
                                                                        luctotalarea = luctotalarea + Val(objChild5.attributes.item(3).text)
                                                                        luctotalbalconyarea = luctotalbalconyarea + Val(objChild5.attributes.item(4).text)
                                                                        luctotalterracearea = luctotalterracearea
                                                                        iJ = iJ + 1
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                            ' IND_FLAT flats are summed like RESI_FLAT, terrace
                                            ' area included.
                                            Case "IND_FLAT"


                                                For Each objChild4 In objChild3.childNodes

                                                    sChild4Val = UCase(objChild4.nodeName)

                                                    Select Case sChild4Val

                                                        Case "FLAT"


                                                            luctotalcoveredareaResi = luctotalcoveredareaResi + Val(objChild4.attributes.item(1).text)
                                                            luctotalcarpetareaResi = luctotalcarpetareaResi + Val(objChild4.attributes.item(2).text)
                                                            luctotalarea = luctotalarea + Val(objChild4.attributes.item(3).text)
                                                            luctotalbalconyarea = luctotalbalconyarea + Val(objChild4.attributes.item(4).text)
                                                            luctotalterracearea = luctotalterracearea + Val(objChild4.attributes.item(5).text)
                                                            iJ = iJ + 1

                                                    End Select
                                                Next
                                        End Select
                                    Next

                                    ' A row is written for every FLOOR, even one without flats,
                                    ' which gets zero areas and zero units.
                                    dtFloorDetailsRow = .NewRow()
                                    dtFloorDetailsRow.BeginEdit()
                                    dtFloorDetailsRow.Item("BUILDINGNO") = sBuildingNo
                                    dtFloorDetailsRow.Item("FLOORNAME") = sFloorName
                                    dtFloorDetailsRow.Item("TOTALPROPAREA") = luctotalcoveredareaResi
                                    dtFloorDetailsRow.Item("TOTALCARPETAREA") = luctotalcarpetareaResi
                                    dtFloorDetailsRow.Item("TOTALBUAAREA") = luctotalarea
                                    dtFloorDetailsRow.Item("TOTALBALCONYAREA") = luctotalbalconyarea
                                    dtFloorDetailsRow.Item("TotalTerraceArea") = luctotalterracearea
                                    dtFloorDetailsRow.Item("TotalNoOFUnits") = iJ
                                    dtFloorDetailsRow.Item("BuildingName") = sBuildingName
                                    rsBuildingFloorDetails.Rows.Add(dtFloorDetailsRow)
                                    ' Marks the new row as unchanged, so the table has no pending
                                    ' changes.
                                    dtFloorDetailsRow.AcceptChanges()
                            End Select
                        Next
                End Select
            Next
        End With

        ' This is the row count, one per FLOOR across all buildings, not the number of BUILDING
        ' elements.
        pvBldgCount = rsBuildingFloorDetails.Rows.Count
        rsBuildingFloorDetails.TableName = "BUILDINGFLOORDETAILS"
        readBuildingDetailsLORRETOR = New DataSet
        ' A DataTable can belong to only one DataSet, so each call needs rsBuildingFloorDetails to
        ' be a table not already in one.
        readBuildingDetailsLORRETOR.Tables.Add(rsBuildingFloorDetails)


    End Function


End Class
