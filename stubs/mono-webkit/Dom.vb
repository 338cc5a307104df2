' STAND-IN: the page model of the plain browser engine (see WebBrowser.vb). It gives a page parsed
' by HtmlAgilityPack the way Internet Explorer shows it to a program: upper-case tag names,
' "className" for the class attribute, absolute links and InnerText with line breaks between blocks.
' Each class is handed out through EngineProxy as the Mono.WebBrowser.DOM interface it stands for.

Namespace Mono.WebKit
    ''' <summary>
    ''' IWindow: Windows Forms reads its document.
    ''' </summary>
    Public Class Window
        Friend ReadOnly Presented As IWindow
        Private ReadOnly browser As Engine

        Public Sub New(owner As Engine)
            browser = owner
            Presented = CType(EngineProxy.Present(GetType(IWindow), Me), IWindow)
        End Sub

        Public ReadOnly Property Document As IDocument
            Get
                Return browser.Document
            End Get
        End Property
    End Class

    ''' <summary>
    ''' INode, the part that Document and Element share.
    ''' </summary>
    Public Class Node
        Friend ReadOnly Presented As INode
        Protected Friend ReadOnly htmlNode As HtmlNode
        Protected Friend ownerDocument As Document

        Public Sub New(node As HtmlNode, owner As Document, presentedAs As Type)
            htmlNode = node
            ownerDocument = owner
            Presented = CType(EngineProxy.Present(presentedAs, Me), INode)
        End Sub

        Public ReadOnly Property Owner As IDocument
            Get
                Return If(ownerDocument Is Nothing, Nothing, CType(ownerDocument.Presented, IDocument))
            End Get
        End Property

        ' Nothing above the root element.
        Public ReadOnly Property Parent As INode
            Get
                If htmlNode.ParentNode Is Nothing OrElse htmlNode.ParentNode.NodeType <> HtmlNodeType.Element Then Return Nothing
                Return ownerDocument.Wrap(htmlNode.ParentNode).Presented
            End Get
        End Property

        ' HtmlElement.RaiseEvent("onclick") clicks the element.
        Public Sub FireEvent(eventName As String)
            If eventName.ToLowerInvariant().TrimStart("o"c, "n"c) = "click" Then RaiseEvent Click(Presented, New NodeEventArgs(Presented))
        End Sub

        Public Event Click As NodeEventHandler
    End Class

    ''' <summary>
    ''' IDocument.
    ''' </summary>
    Public Class Document
        Inherits Node

        Private ReadOnly pageUrl As String
        Private ReadOnly pageWindow As Window
        Private ReadOnly elements As New Dictionary(Of HtmlNode, Element)

        Public Sub New(html As String, url As String, window As Window)
            MyBase.New(Parse(html), Nothing, GetType(IDocument))
            pageUrl = url
            pageWindow = window
        End Sub

        Private Shared Function Parse(html As String) As HtmlNode
            Dim page As New HtmlDocument()
            page.LoadHtml(html)
            Return page.DocumentNode
        End Function

        ' One Element per node, so a node's events and identity stay with it.
        Friend Function Wrap(node As HtmlNode) As Element
            If Not elements.ContainsKey(node) Then elements(node) = New Element(node, Me)
            Return elements(node)
        End Function

        ' The elements among the nodes, in document order, as an IElementCollection.
        Friend Function Collect(nodes As IEnumerable(Of HtmlNode)) As IElementCollection
            Dim collection As New ArrayList()
            For Each node As HtmlNode In nodes.Where(Function(n) n.NodeType = HtmlNodeType.Element)
                collection.Add(Wrap(node).Presented)
            Next
            Return CType(EngineProxy.Present(GetType(IElementCollection), collection), IElementCollection)
        End Function

        Public ReadOnly Property Url As String
            Get
                Return pageUrl
            End Get
        End Property
        Public ReadOnly Property Window As IWindow
            Get
                Return pageWindow.Presented
            End Get
        End Property
        Public Function GetElementsByTagName(name As String) As IElementCollection
            Return Collect(htmlNode.Descendants(name.ToLowerInvariant()))
        End Function
        Public ReadOnly Property Links As IElementCollection
            Get
                Return Collect(htmlNode.Descendants().Where(Function(n) (n.Name = "a" OrElse n.Name = "area") AndAlso n.Attributes.Contains("href")))
            End Get
        End Property
        ' As in Internet Explorer, the body is active until something takes the focus.
        Public ReadOnly Property Active As IElement
            Get
                Dim body As HtmlNode = htmlNode.Descendants("body").FirstOrDefault()
                Return If(body Is Nothing, Nothing, CType(Wrap(body).Presented, IElement))
            End Get
        End Property
    End Class

    ''' <summary>
    ''' IElement.
    ''' </summary>
    Public Class Element
        Inherits Node

        Private Shared ReadOnly blockTags As New HashSet(Of String) From {
            "address", "blockquote", "body", "br", "caption", "center", "dd", "div", "dl", "dt", "fieldset", "form",
            "h1", "h2", "h3", "h4", "h5", "h6", "hr", "html", "li", "ol", "p", "pre", "table", "tbody", "tfoot", "thead", "tr", "ul"}

        Public Sub New(node As HtmlNode, owner As Document)
            MyBase.New(node, owner, GetType(IElement))
        End Sub

        Public ReadOnly Property TagName As String
            Get
                Return htmlNode.Name.ToUpperInvariant()
            End Get
        End Property

        ''' <summary>
        ''' "" for a missing attribute; "className" reads the class attribute; href and src are absolute.
        ''' </summary>
        Public Function GetAttribute(name As String) As String
            If name = "className" Then name = "class"
            Dim value As String = HtmlEntity.DeEntitize(htmlNode.GetAttributeValue(name.ToLowerInvariant(), ""))
            If value <> "" AndAlso (name = "href" OrElse name = "src") Then
                Dim absolute As Uri = Nothing
                If Uri.TryCreate(New Uri(ownerDocument.Url), value, absolute) Then value = absolute.AbsoluteUri
            End If
            Return value
        End Function

        Public ReadOnly Property All As IElementCollection
            Get
                Return ownerDocument.Collect(htmlNode.Descendants())
            End Get
        End Property
        Public ReadOnly Property Children As IElementCollection
            Get
                Return ownerDocument.Collect(htmlNode.ChildNodes)
            End Get
        End Property
        Public Function GetElementsByTagName(name As String) As IElementCollection
            Return ownerDocument.Collect(htmlNode.Descendants(name.ToLowerInvariant()))
        End Function

        ''' <summary>
        ''' The text with entities decoded, white space collapsed and a line break between blocks and
        ''' rows; setting it replaces the element's content with that text, each line break kept as a br tag.
        ''' </summary>
        Public Property InnerText As String
            Get
                Dim text As New StringBuilder()
                AppendText(htmlNode, text, "")
                Return text.ToString()
            End Get
            Set(value As String)
                htmlNode.InnerHtml = Regex.Replace(WebUtility.HtmlEncode(value), "\r\n?|\n", "<br>")
            End Set
        End Property

        ' separator is what goes before the next text: "", a space or a line break.
        Private Shared Sub AppendText(node As HtmlNode, text As StringBuilder, ByRef separator As String)
            If node.NodeType = HtmlNodeType.Text Then
                Dim words As String = Regex.Replace(HtmlEntity.DeEntitize(node.InnerText), "\s+", " ")
                If words.StartsWith(" ") AndAlso separator = "" Then separator = " "
                If words.Trim() = "" Then Return
                If text.Length > 0 Then text.Append(separator)
                text.Append(words.Trim())
                separator = If(words.EndsWith(" "), " ", "")
            ElseIf node.NodeType = HtmlNodeType.Element AndAlso node.Name <> "script" AndAlso node.Name <> "style" Then
                Dim isBlock As Boolean = blockTags.Contains(node.Name)
                If isBlock Then
                    separator = vbCrLf
                ElseIf (node.Name = "td" OrElse node.Name = "th") AndAlso separator = "" Then
                    separator = " "
                End If
                For Each child As HtmlNode In node.ChildNodes
                    AppendText(child, text, separator)
                Next
                If isBlock Then separator = vbCrLf
            End If
        End Sub

        Public ReadOnly Property InnerHTML As String
            Get
                Return htmlNode.InnerHtml
            End Get
        End Property
        Public ReadOnly Property OuterHTML As String
            Get
                Return htmlNode.OuterHtml
            End Get
        End Property
    End Class
End Namespace
