' Stand-in for the MSXML 6 DOM: DOMDocument60 and its nodes, handing on to System.Xml. A missing
' attribute reads as DBNull, as the DOM's VT_NULL does.
Namespace MSXML2
    Public Class DOMDocument60
        Private m_doc As New System.Xml.XmlDocument
        Private m_url As String = ""
        Public Function loadXML(ByVal bstrXML As String) As Boolean
            Try
                m_doc.LoadXml(bstrXML)
                Return True
            Catch ex As System.Xml.XmlException
                m_doc = New System.Xml.XmlDocument
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Only a string source works here, since the argument goes through CStr and is read by
        ''' XmlDocument.Load, whereas MSXML's load also takes a stream or another DOM document; and
        ''' this stub always finishes loading before it returns, while a DOMDocument60 loads
        ''' asynchronously unless its async property is set to False.
        ''' </summary>
        Public Function load(ByVal xmlSource As Object) As Boolean
            m_url = CStr(xmlSource)
            Try
                m_doc.Load(m_url)
                Return True
            Catch ex As Exception
                m_doc = New System.Xml.XmlDocument
                Return False
            End Try
        End Function
        Public ReadOnly Property documentElement As IXMLDOMElement
            Get
                If m_doc.DocumentElement Is Nothing Then Return Nothing
                Return New DOMNode(m_doc.DocumentElement)
            End Get
        End Property
        Public ReadOnly Property childNodes As IXMLDOMNodeList
            Get
                Return New DOMNodeList(m_doc.ChildNodes)
            End Get
        End Property
        Public ReadOnly Property url As String
            Get
                Return m_url
            End Get
        End Property
    End Class
    Public Interface IXMLDOMNode
        ReadOnly Property nodeName As String
        ReadOnly Property childNodes As IXMLDOMNodeList
    End Interface
    Public Interface IXMLDOMElement
        Inherits IXMLDOMNode
        Function getAttribute(ByVal name As String) As Object
    End Interface
    Public Interface IXMLDOMNodeList
        Inherits System.Collections.IEnumerable
        ReadOnly Property length As Integer
        ReadOnly Property item(ByVal index As Integer) As IXMLDOMNode
    End Interface
    Friend Class DOMNode
        Implements IXMLDOMElement
        Private ReadOnly m_node As System.Xml.XmlNode
        Public Sub New(ByVal node As System.Xml.XmlNode)
            m_node = node
        End Sub
        Public ReadOnly Property nodeName As String Implements IXMLDOMNode.nodeName
            Get
                Return m_node.Name
            End Get
        End Property
        Public ReadOnly Property childNodes As IXMLDOMNodeList Implements IXMLDOMNode.childNodes
            Get
                Return New DOMNodeList(m_node.ChildNodes)
            End Get
        End Property
        Public Function getAttribute(ByVal name As String) As Object Implements IXMLDOMElement.getAttribute
            Dim el = TryCast(m_node, System.Xml.XmlElement)
            If el Is Nothing OrElse Not el.HasAttribute(name) Then Return DBNull.Value
            Return el.GetAttribute(name)
        End Function
    End Class
    Friend Class DOMNodeList
        Implements IXMLDOMNodeList
        Private ReadOnly m_nodes As New List(Of IXMLDOMNode)
        Public Sub New(ByVal nodes As System.Xml.XmlNodeList)
            For Each n As System.Xml.XmlNode In nodes
                m_nodes.Add(New DOMNode(n))
            Next
        End Sub
        Public ReadOnly Property length As Integer Implements IXMLDOMNodeList.length
            Get
                Return m_nodes.Count
            End Get
        End Property
        Public ReadOnly Property item(ByVal index As Integer) As IXMLDOMNode Implements IXMLDOMNodeList.item
            Get
                If index < 0 OrElse index >= m_nodes.Count Then Return Nothing
                Return m_nodes(index)
            End Get
        End Property
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return m_nodes.GetEnumerator()
        End Function
    End Class
End Namespace
