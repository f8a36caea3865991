' A stand-in for the MIL.Html HTML parser, with only the members that c_ImageSearch.Search calls;
' the parsing is handed on to the HtmlAgilityPack package.

Public Class HtmlDocument

    Private ReadOnly doc As New HtmlAgilityPack.HtmlDocument

    ''' <summary>
    ''' Parses html; unless WantSpaces is True, text nodes that hold only white space are dropped.
    ''' </summary>
    Public Shared Function Create(ByVal Html As String, ByVal WantSpaces As Boolean) As HtmlDocument
        Dim result As New HtmlDocument
        result.doc.LoadHtml(Html)
        If Not WantSpaces Then
            For Each node In result.doc.DocumentNode.Descendants().ToList()
                If node.NodeType = HtmlAgilityPack.HtmlNodeType.Text AndAlso node.InnerText.Trim() = "" Then node.Remove()
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' The document's top-level nodes.
    ''' </summary>
    Public ReadOnly Property Nodes() As HtmlNodeCollection
        Get
            Dim coll As New HtmlNodeCollection
            For Each node In doc.DocumentNode.ChildNodes
                coll.Add(HtmlNode.Wrap(node))
            Next
            Return coll
        End Get
    End Property
End Class

Public Class HtmlNodeCollection
    Inherits List(Of HtmlNode)

    ''' <summary>
    ''' The nodes whose attribute Name has Value, among these nodes and, if SearchChildren is True,
    ''' all their descendants, in document order.
    ''' </summary>
    Public Function FindByAttributeNameValue(ByVal Name As String, ByVal Value As String, ByVal SearchChildren As Boolean) As HtmlNodeCollection
        Dim found As New HtmlNodeCollection
        For Each node In Me
            For Each n In If(SearchChildren, node.Node.DescendantsAndSelf(), {node.Node})
                If n.Attributes.Contains(Name) AndAlso n.Attributes(Name).Value = Value Then found.Add(HtmlNode.Wrap(n))
            Next
        Next
        Return found
    End Function
End Class

Public Class HtmlNode

    Friend ReadOnly Node As HtmlAgilityPack.HtmlNode

    Friend Sub New(ByVal Node As HtmlAgilityPack.HtmlNode)
        Me.Node = Node
    End Sub

    Friend Shared Function Wrap(ByVal Node As HtmlAgilityPack.HtmlNode) As HtmlNode
        If Node Is Nothing Then Return Nothing
        If Node.NodeType = HtmlAgilityPack.HtmlNodeType.Element Then Return New HtmlElement(Node)
        Return New HtmlNode(Node)
    End Function

    ''' <summary>
    ''' The node that follows this one under the same parent; Nothing after the last.
    ''' </summary>
    Public ReadOnly Property [Next]() As HtmlNode
        Get
            Return Wrap(Node.NextSibling)
        End Get
    End Property
End Class

Public Class HtmlElement
    Inherits HtmlNode

    Friend Sub New(ByVal Node As HtmlAgilityPack.HtmlNode)
        MyBase.New(Node)
    End Sub

    ''' <summary>
    ''' The text inside the element; for a script, the script as written.
    ''' </summary>
    Public Function Text() As String
        Return Node.InnerText
    End Function
End Class
