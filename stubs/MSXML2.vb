' Stand-in for MSXML2, the COM XML DOM (Microsoft XML Core Services), which can't be had here.
' Each MSXML2 node wraps a System.Xml node; the same System.Xml node always gives back the same
' wrapper, so a node read twice is one object. Members are those the callers use, with MSXML's
' results under its default white-space handling: white space alone between tags is not a node
' (childNodes skip it) and counts as one space in text; text is the concatenated text of the node
' and its descendants, trimmed. item(i) past the end and getNamedItem of a missing attribute give
' Nothing; load answers False on a file it can't read.
Imports System.Collections
Imports System.Runtime.CompilerServices
Imports System.Xml

Namespace MSXML2

    ''' <summary>A node of the DOM (element, attribute, text, document).</summary>
    Public Class IXMLDOMNode
        Private Shared mobjWrappers As New ConditionalWeakTable(Of XmlNode, IXMLDOMNode)
        Friend mobjNode As XmlNode

        Friend Sub New(ByVal pobjNode As XmlNode)
            mobjNode = pobjNode
        End Sub

        ''' <summary>The one wrapper of a System.Xml node, of the MSXML2 type that matches it.</summary>
        Friend Shared Function Wrap(ByVal pobjNode As XmlNode) As IXMLDOMNode
            If pobjNode Is Nothing Then Return Nothing
            Return mobjWrappers.GetValue(pobjNode, Function(n As XmlNode) NewWrapper(n))
        End Function

        Private Shared Function NewWrapper(ByVal pobjNode As XmlNode) As IXMLDOMNode
            If TypeOf pobjNode Is XmlElement Then Return New IXMLDOMElement(pobjNode)
            If TypeOf pobjNode Is XmlAttribute Then Return New IXMLDOMAttribute(pobjNode)
            Return New IXMLDOMNode(pobjNode)
        End Function

        Friend Shared Function Unwrap(ByVal pobjNode As IXMLDOMNode) As XmlNode
            If pobjNode Is Nothing Then Return Nothing
            Return pobjNode.mobjNode
        End Function

        Public Property text() As String
            Get
                Dim lobjText As New System.Text.StringBuilder
                AppendText(mobjNode, lobjText)
                Return lobjText.ToString().Trim(" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf)
            End Get
            Set(ByVal Value As String)
                mobjNode.InnerText = Value
            End Set
        End Property

        ''' <summary>Text and CDATA as written; white space alone between tags as one space.</summary>
        Private Shared Sub AppendText(ByVal pobjNode As XmlNode, ByVal pobjText As System.Text.StringBuilder)
            Select Case pobjNode.NodeType
                Case XmlNodeType.Text, XmlNodeType.CDATA, XmlNodeType.SignificantWhitespace, XmlNodeType.Attribute
                    pobjText.Append(pobjNode.Value)
                Case XmlNodeType.Whitespace
                    pobjText.Append(" ")
                Case XmlNodeType.Element, XmlNodeType.Document, XmlNodeType.EntityReference
                    For Each lobjChild As XmlNode In pobjNode.ChildNodes
                        AppendText(lobjChild, pobjText)
                    Next
            End Select
        End Sub

        Public ReadOnly Property nodeName() As String
            Get
                Return mobjNode.Name
            End Get
        End Property

        ''' <summary>The attributes of an element; Nothing for other kinds of node.</summary>
        Public ReadOnly Property attributes() As IXMLDOMNamedNodeMap
            Get
                If mobjNode.Attributes Is Nothing Then Return Nothing
                Return New IXMLDOMNamedNodeMap(mobjNode.Attributes)
            End Get
        End Property

        Public ReadOnly Property childNodes() As IXMLDOMNodeList
            Get
                Return New IXMLDOMNodeList(mobjNode.ChildNodes)
            End Get
        End Property

        Public ReadOnly Property parentNode() As IXMLDOMNode
            Get
                Return Wrap(mobjNode.ParentNode)
            End Get
        End Property

        Public Function hasChildNodes() As Boolean
            Return childNodes.length > 0
        End Function

        Public Function appendChild(ByVal pobjNewChild As IXMLDOMNode) As IXMLDOMNode
            Return Wrap(mobjNode.AppendChild(Unwrap(pobjNewChild)))
        End Function

        ''' <summary>Inserts before pobjRefChild; a Nothing reference appends, as MSXML does.</summary>
        Public Function insertBefore(ByVal pobjNewChild As IXMLDOMNode, ByVal pobjRefChild As Object) As IXMLDOMNode
            Return Wrap(mobjNode.InsertBefore(Unwrap(pobjNewChild), Unwrap(TryCast(pobjRefChild, IXMLDOMNode))))
        End Function

        Public Function removeChild(ByVal pobjChild As IXMLDOMNode) As IXMLDOMNode
            Return Wrap(mobjNode.RemoveChild(Unwrap(pobjChild)))
        End Function
    End Class

    ''' <summary>An element node.</summary>
    Public Class IXMLDOMElement
        Inherits IXMLDOMNode

        Friend Sub New(ByVal pobjNode As XmlNode)
            MyBase.New(pobjNode)
        End Sub

        Public Function getElementsByTagName(ByVal psTagName As String) As IXMLDOMNodeList
            Return New IXMLDOMNodeList(DirectCast(mobjNode, XmlElement).GetElementsByTagName(psTagName))
        End Function

        Public Sub setAttribute(ByVal psName As String, ByVal pobjValue As Object)
            DirectCast(mobjNode, XmlElement).SetAttribute(psName, Convert.ToString(pobjValue))
        End Sub
    End Class

    ''' <summary>An attribute node; text is its value.</summary>
    Public Class IXMLDOMAttribute
        Inherits IXMLDOMNode

        Friend Sub New(ByVal pobjNode As XmlNode)
            MyBase.New(pobjNode)
        End Sub
    End Class

    ''' <summary>A live list of nodes (child nodes or elements found by tag name), without
    ''' the white space between tags.</summary>
    Public Class IXMLDOMNodeList
        Implements IEnumerable
        Private mobjList As XmlNodeList

        Friend Sub New(ByVal pobjList As XmlNodeList)
            mobjList = pobjList
        End Sub

        Private Function Nodes() As ArrayList
            Dim lobjNodes As New ArrayList
            For Each lobjNode As XmlNode In mobjList
                If lobjNode.NodeType <> XmlNodeType.Whitespace Then lobjNodes.Add(IXMLDOMNode.Wrap(lobjNode))
            Next
            Return lobjNodes
        End Function

        ''' <summary>The node at a 0-based index, or Nothing past either end.</summary>
        Default Public ReadOnly Property item(ByVal piIndex As Integer) As IXMLDOMNode
            Get
                Dim lobjNodes As ArrayList = Nodes()
                If piIndex < 0 OrElse piIndex >= lobjNodes.Count Then Return Nothing
                Return lobjNodes(piIndex)
            End Get
        End Property

        Public ReadOnly Property length() As Integer
            Get
                Return Nodes().Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Nodes().GetEnumerator()
        End Function
    End Class

    ''' <summary>The attributes of an element, by index or by name.</summary>
    Public Class IXMLDOMNamedNodeMap
        Implements IEnumerable
        Private mobjMap As XmlAttributeCollection

        Friend Sub New(ByVal pobjMap As XmlAttributeCollection)
            mobjMap = pobjMap
        End Sub

        Default Public ReadOnly Property item(ByVal piIndex As Integer) As IXMLDOMNode
            Get
                If piIndex < 0 OrElse piIndex >= mobjMap.Count Then Return Nothing
                Return IXMLDOMNode.Wrap(mobjMap(piIndex))
            End Get
        End Property

        Public Function getNamedItem(ByVal psName As String) As IXMLDOMNode
            Return IXMLDOMNode.Wrap(mobjMap.GetNamedItem(psName))
        End Function

        Public ReadOnly Property length() As Integer
            Get
                Return mobjMap.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim lobjNodes As New ArrayList
            For Each lobjNode As XmlNode In mobjMap
                lobjNodes.Add(IXMLDOMNode.Wrap(lobjNode))
            Next
            Return lobjNodes.GetEnumerator()
        End Function
    End Class

    ''' <summary>The document: loads and saves a file and makes new nodes.</summary>
    Public Class DOMDocument
        Inherits IXMLDOMNode

        Public Sub New()
            MyBase.New(New XmlDocument() With {.PreserveWhitespace = True})
        End Sub

        Private ReadOnly Property Doc() As XmlDocument
            Get
                Return DirectCast(mobjNode, XmlDocument)
            End Get
        End Property

        Public ReadOnly Property documentElement() As IXMLDOMElement
            Get
                Return Wrap(Doc.DocumentElement)
            End Get
        End Property

        Public Function getElementsByTagName(ByVal psTagName As String) As IXMLDOMNodeList
            Return New IXMLDOMNodeList(Doc.GetElementsByTagName(psTagName))
        End Function

        ''' <summary>Makes a node of the given DOM node type (1 element, 2 attribute, 3 text ...).</summary>
        Public Function createNode(ByVal pobjType As Object, ByVal psName As String, ByVal psNamespaceURI As String) As IXMLDOMNode
            Return Wrap(Doc.CreateNode(CType(CInt(pobjType), XmlNodeType), psName, psNamespaceURI))
        End Function

        Public Function createElement(ByVal psTagName As String) As IXMLDOMElement
            Return Wrap(Doc.CreateElement(psTagName))
        End Function

        ''' <summary>Reads the file; False (and an empty document) when it can't be read or parsed.</summary>
        Public Function load(ByVal pobjSource As Object) As Boolean
            Try
                Doc.Load(Convert.ToString(pobjSource))
                Return True
            Catch ex As Exception
                Doc.RemoveAll()
                Return False
            End Try
        End Function

        Public Sub save(ByVal pobjDestination As Object)
            Doc.Save(Convert.ToString(pobjDestination))
        End Sub
    End Class

End Namespace
