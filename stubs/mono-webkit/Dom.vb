' STAND-IN: the page model of the plain browser engine (see WebBrowser.vb). It gives a page parsed
' by HtmlAgilityPack the way Internet Explorer shows it to a program: upper-case tag names,
' "className" for the class attribute, absolute links and InnerText with line breaks between blocks.
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Mono.WebKit
    Public Class Window
        Implements IWindow

        Private ReadOnly browser As Engine

        Public Sub New(owner As Engine)
            browser = owner
        End Sub

        Public ReadOnly Property Document As IDocument Implements IWindow.Document
            Get
                Return browser.Document
            End Get
        End Property

        Public Overrides Function Equals(obj As Object) As Boolean Implements IWindow.Equals
            Return MyBase.Equals(obj)
        End Function
        Public Overrides Function GetHashCode() As Integer Implements IWindow.GetHashCode
            Return MyBase.GetHashCode()
        End Function

        Public Event [Error] As EventHandler Implements IWindow.Error
        Public Event Load As EventHandler Implements IWindow.Load
        Public Event OnBlur As EventHandler Implements IWindow.OnBlur
        Public Event OnFocus As EventHandler Implements IWindow.OnFocus
        Public Event Scroll As EventHandler Implements IWindow.Scroll
        Public Event Unload As EventHandler Implements IWindow.Unload

        ' Not used by this program: each group below throws.
        Public Sub NotSupported(eventName As String, handler As EventHandler) Implements IWindow.AttachEventHandler, IWindow.DetachEventHandler
            Throw New NotSupportedException()
        End Sub
        Public Sub NotSupported() Implements IWindow.Focus
            Throw New NotSupportedException()
        End Sub
        Public Sub NotSupported(url As String) Implements IWindow.Open
            Throw New NotSupportedException()
        End Sub
        Public Sub NotSupported(x As Integer, y As Integer) Implements IWindow.ScrollTo
            Throw New NotSupportedException()
        End Sub
        Public ReadOnly Property Frames As IWindowCollection Implements IWindow.Frames
            Get
                Throw New NotSupportedException()
            End Get
        End Property
        Public ReadOnly Property History As IHistory Implements IWindow.History
            Get
                Throw New NotSupportedException()
            End Get
        End Property
        Public Property Name As String Implements IWindow.Name
            Get
                Throw New NotSupportedException()
            End Get
            Set(value As String)
                Throw New NotSupportedException()
            End Set
        End Property
        Public ReadOnly Property NotSupportedWindow As IWindow Implements IWindow.Parent, IWindow.Top
            Get
                Throw New NotSupportedException()
            End Get
        End Property
        Public ReadOnly Property StatusText As String Implements IWindow.StatusText
            Get
                Throw New NotSupportedException()
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A node of the page; Document and Element build on it.
    ''' </summary>
    Public Class Node
        Implements INode

        Protected Friend ReadOnly htmlNode As HtmlNode
        Protected Friend ownerDocument As Document

        Public Sub New(node As HtmlNode, owner As Document)
            htmlNode = node
            ownerDocument = owner
        End Sub

        Public ReadOnly Property Owner As IDocument Implements INode.Owner
            Get
                Return ownerDocument
            End Get
        End Property

        ' Nothing above the root element.
        Public ReadOnly Property Parent As INode Implements INode.Parent
            Get
                If htmlNode.ParentNode Is Nothing OrElse htmlNode.ParentNode.NodeType <> HtmlNodeType.Element Then Return Nothing
                Return ownerDocument.Wrap(htmlNode.ParentNode)
            End Get
        End Property

        ' HtmlElement.RaiseEvent("onclick") clicks the element.
        Public Sub FireEvent(eventName As String) Implements INode.FireEvent
            If eventName.ToLowerInvariant().TrimStart("o"c, "n"c) = "click" Then RaiseEvent Click(Me, New NodeEventArgs(Me))
        End Sub

        Public Overrides Function Equals(obj As Object) As Boolean Implements INode.Equals
            Return MyBase.Equals(obj)
        End Function
        Public Overrides Function GetHashCode() As Integer Implements INode.GetHashCode
            Return MyBase.GetHashCode()
        End Function

        Public Event Click As NodeEventHandler Implements INode.Click
        Public Event DoubleClick As NodeEventHandler Implements INode.DoubleClick
        Public Event KeyDown As NodeEventHandler Implements INode.KeyDown
        Public Event KeyPress As NodeEventHandler Implements INode.KeyPress
        Public Event KeyUp As NodeEventHandler Implements INode.KeyUp
        Public Event MouseDown As NodeEventHandler Implements INode.MouseDown
        Public Event MouseEnter As NodeEventHandler Implements INode.MouseEnter
        Public Event MouseLeave As NodeEventHandler Implements INode.MouseLeave
        Public Event MouseMove As NodeEventHandler Implements INode.MouseMove
        Public Event MouseOver As NodeEventHandler Implements INode.MouseOver
        Public Event MouseUp As NodeEventHandler Implements INode.MouseUp
        Public Event OnBlur As NodeEventHandler Implements INode.OnBlur
        Public Event OnFocus As NodeEventHandler Implements INode.OnFocus

        ' Not used by this program: each group below throws.
        Public Function NotSupported(child As INode) As INode Implements INode.AppendChild, INode.RemoveChild
            Throw New NotSupportedException()
        End Function
        Public Function NotSupported(newChild As INode, otherChild As INode) As INode Implements INode.InsertBefore, INode.ReplaceChild
            Throw New NotSupportedException()
        End Function
        Public Sub NotSupported(eventName As String, handler As [Delegate]) Implements INode.AttachEventHandler, INode.DetachEventHandler
            Throw New NotSupportedException()
        End Sub
        Public Sub NotSupported(eventName As String, handler As EventHandler) Implements INode.AttachEventHandler, INode.DetachEventHandler
            Throw New NotSupportedException()
        End Sub
        Public ReadOnly Property AccessibleObject As IntPtr Implements INode.AccessibleObject
            Get
                Throw New NotSupportedException()
            End Get
        End Property
        Public ReadOnly Property Attributes As IAttributeCollection Implements INode.Attributes
            Get
                Throw New NotSupportedException()
            End Get
        End Property
        Public ReadOnly Property ChildNodes As INodeList Implements INode.ChildNodes
            Get
                Throw New NotSupportedException()
            End Get
        End Property
        Public ReadOnly Property NotSupportedNode As INode Implements INode.FirstChild, INode.LastChild, INode.Next, INode.Previous
            Get
                Throw New NotSupportedException()
            End Get
        End Property
        Public ReadOnly Property LocalName As String Implements INode.LocalName
            Get
                Throw New NotSupportedException()
            End Get
        End Property
        Public ReadOnly Property Type As NodeType Implements INode.Type
            Get
                Throw New NotSupportedException()
            End Get
        End Property
        Public Property Value As String Implements INode.Value
            Get
                Throw New NotSupportedException()
            End Get
            Set(value As String)
                Throw New NotSupportedException()
            End Set
        End Property
    End Class

    Public Class Document
        Inherits Node
        Implements IDocument

        Private ReadOnly pageUrl As String
        Private ReadOnly pageWindow As IWindow
        Private ReadOnly elements As New Dictionary(Of HtmlNode, Element)

        Public Sub New(html As String, url As String, window As IWindow)
            MyBase.New(Parse(html), Nothing)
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

        Friend Function Collect(nodes As IEnumerable(Of HtmlNode)) As ElementCollection
            Dim collection As New ElementCollection()
            For Each node As HtmlNode In nodes.Where(Function(n) n.NodeType = HtmlNodeType.Element)
                collection.Add(Wrap(node))
            Next
            Return collection
        End Function

        Public ReadOnly Property Url As String Implements IDocument.Url
            Get
                Return pageUrl
            End Get
        End Property
        Public ReadOnly Property Window As IWindow Implements IDocument.Window
            Get
                Return pageWindow
            End Get
        End Property
        Public Function GetElementsByTagName(name As String) As IElementCollection Implements IDocument.GetElementsByTagName
            Return Collect(htmlNode.Descendants(name.ToLowerInvariant()))
        End Function
        Public ReadOnly Property Links As IElementCollection Implements IDocument.Links
            Get
                Return Collect(htmlNode.Descendants().Where(Function(n) (n.Name = "a" OrElse n.Name = "area") AndAlso n.Attributes.Contains("href")))
            End Get
        End Property
        ' As in Internet Explorer, the body is active until something takes the focus.
        Public ReadOnly Property Active As IElement Implements IDocument.Active
            Get
                Dim body As HtmlNode = htmlNode.Descendants("body").FirstOrDefault()
                Return If(body Is Nothing, Nothing, Wrap(body))
            End Get
        End Property
        Public Function DocumentHashCode() As Integer Implements IDocument.GetHashCode
            Return GetHashCode()
        End Function

        Public Event LoadStopped As EventHandler Implements IDocument.LoadStopped

        ' Not used by this program: each group below throws.
        Public Function CreateAttribute(name As String) As IAttribute Implements IDocument.CreateAttribute
            Throw New NotSupportedException()
        End Function
        Public Function NotSupportedElement(text As String) As IElement Implements IDocument.CreateElement, IDocument.GetElementById
            Throw New NotSupportedException()
        End Function
        Public Function GetElement(x As Integer, y As Integer) As IElement Implements IDocument.GetElement
            Throw New NotSupportedException()
        End Function
        Public Function InvokeScript(script As String) As String Implements IDocument.InvokeScript
            Throw New NotSupportedException()
        End Function
        Public Sub Write(text As String) Implements IDocument.Write
            Throw New NotSupportedException()
        End Sub
        Public Property NotSupportedText As String Implements IDocument.ActiveLinkColor, IDocument.BackColor, IDocument.Background, IDocument.Charset, IDocument.Cookie, IDocument.ForeColor, IDocument.LinkColor, IDocument.Title, IDocument.VisitedLinkColor
            Get
                Throw New NotSupportedException()
            End Get
            Set(value As String)
                Throw New NotSupportedException()
            End Set
        End Property
        Public ReadOnly Property NotSupportedCollection As IElementCollection Implements IDocument.Anchors, IDocument.Applets, IDocument.Forms, IDocument.Images
            Get
                Throw New NotSupportedException()
            End Get
        End Property
        Public ReadOnly Property NotSupportedRoot As IElement Implements IDocument.Body, IDocument.DocumentElement
            Get
                Throw New NotSupportedException()
            End Get
        End Property
        Public ReadOnly Property DocType As IDocumentType Implements IDocument.DocType
            Get
                Throw New NotSupportedException()
            End Get
        End Property
        Public ReadOnly Property Domain As String Implements IDocument.Domain
            Get
                Throw New NotSupportedException()
            End Get
        End Property
        Public ReadOnly Property Implementation As IDOMImplementation Implements IDocument.Implementation
            Get
                Throw New NotSupportedException()
            End Get
        End Property
        Public ReadOnly Property Stylesheets As IStylesheetList Implements IDocument.Stylesheets
            Get
                Throw New NotSupportedException()
            End Get
        End Property
    End Class

    Public Class Element
        Inherits Node
        Implements IElement

        Private Shared ReadOnly blockTags As New HashSet(Of String) From {
            "address", "blockquote", "body", "br", "caption", "center", "dd", "div", "dl", "dt", "fieldset", "form",
            "h1", "h2", "h3", "h4", "h5", "h6", "hr", "html", "li", "ol", "p", "pre", "table", "tbody", "tfoot", "thead", "tr", "ul"}

        Public Sub New(node As HtmlNode, owner As Document)
            MyBase.New(node, owner)
        End Sub

        Public ReadOnly Property TagName As String Implements IElement.TagName
            Get
                Return htmlNode.Name.ToUpperInvariant()
            End Get
        End Property

        ''' <summary>
        ''' "" for a missing attribute; "className" reads the class attribute; href and src are absolute.
        ''' </summary>
        Public Function GetAttribute(name As String) As String Implements IElement.GetAttribute
            If name = "className" Then name = "class"
            Dim value As String = HtmlEntity.DeEntitize(htmlNode.GetAttributeValue(name.ToLowerInvariant(), ""))
            If value <> "" AndAlso (name = "href" OrElse name = "src") Then
                Dim absolute As Uri = Nothing
                If Uri.TryCreate(New Uri(ownerDocument.Url), value, absolute) Then value = absolute.AbsoluteUri
            End If
            Return value
        End Function

        Public ReadOnly Property All As IElementCollection Implements IElement.All
            Get
                Return ownerDocument.Collect(htmlNode.Descendants())
            End Get
        End Property
        Public ReadOnly Property Children As IElementCollection Implements IElement.Children
            Get
                Return ownerDocument.Collect(htmlNode.ChildNodes)
            End Get
        End Property
        Public Function GetElementsByTagName(name As String) As IElementCollection Implements IElement.GetElementsByTagName
            Return ownerDocument.Collect(htmlNode.Descendants(name.ToLowerInvariant()))
        End Function

        ''' <summary>
        ''' The text with entities decoded, white space collapsed and a line break between blocks and
        ''' rows; setting it replaces the element's content with that text.
        ''' </summary>
        Public Property InnerText As String Implements IElement.InnerText
            Get
                Dim text As New StringBuilder()
                AppendText(htmlNode, text, "")
                Return text.ToString()
            End Get
            Set(value As String)
                htmlNode.RemoveAllChildren()
                htmlNode.AppendChild(htmlNode.OwnerDocument.CreateTextNode(WebUtility.HtmlEncode(value)))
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

        Public Property InnerHTML As String Implements IElement.InnerHTML
            Get
                Return htmlNode.InnerHtml
            End Get
            Set(value As String)
                Throw New NotSupportedException()
            End Set
        End Property
        Public Property OuterHTML As String Implements IElement.OuterHTML
            Get
                Return htmlNode.OuterHtml
            End Get
            Set(value As String)
                Throw New NotSupportedException()
            End Set
        End Property
        Public Function ElementHashCode() As Integer Implements IElement.GetHashCode
            Return GetHashCode()
        End Function

        ' Not used by this program: each group below throws.
        Public Function AppendChild(child As IElement) As IElement Implements IElement.AppendChild
            Throw New NotSupportedException()
        End Function
        Public Sub NotSupported() Implements IElement.Blur, IElement.Focus
            Throw New NotSupportedException()
        End Sub
        Public Function HasAttribute(name As String) As Boolean Implements IElement.HasAttribute
            Throw New NotSupportedException()
        End Function
        Public Sub ScrollIntoView(alignWithTop As Boolean) Implements IElement.ScrollIntoView
            Throw New NotSupportedException()
        End Sub
        Public Sub SetAttribute(name As String, value As String) Implements IElement.SetAttribute
            Throw New NotSupportedException()
        End Sub
        Public ReadOnly Property NotSupportedSize As Integer Implements IElement.ClientHeight, IElement.ClientWidth, IElement.OffsetHeight, IElement.OffsetLeft, IElement.OffsetTop, IElement.OffsetWidth, IElement.ScrollHeight, IElement.ScrollWidth
            Get
                Throw New NotSupportedException()
            End Get
        End Property
        Public Property NotSupportedNumber As Integer Implements IElement.ScrollLeft, IElement.ScrollTop, IElement.TabIndex
            Get
                Throw New NotSupportedException()
            End Get
            Set(value As Integer)
                Throw New NotSupportedException()
            End Set
        End Property
        Public ReadOnly Property ContentStream As IO.Stream Implements IElement.ContentStream
            Get
                Throw New NotSupportedException()
            End Get
        End Property
        Public Property Disabled As Boolean Implements IElement.Disabled
            Get
                Throw New NotSupportedException()
            End Get
            Set(value As Boolean)
                Throw New NotSupportedException()
            End Set
        End Property
        Public ReadOnly Property OffsetParent As IElement Implements IElement.OffsetParent
            Get
                Throw New NotSupportedException()
            End Get
        End Property
        Public Property NotSupportedText As String Implements IElement.OuterText, IElement.Style
            Get
                Throw New NotSupportedException()
            End Get
            Set(value As String)
                Throw New NotSupportedException()
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Elements in document order; Windows Forms walks it through IEnumerable.
    ''' </summary>
    Public Class ElementCollection
        Inherits ArrayList
        Implements IElementCollection

        Public Function CollectionHashCode() As Integer Implements IElementCollection.GetHashCode, INodeList.GetHashCode
            Return GetHashCode()
        End Function

        ' Not used by this program: each below throws.
        Public Property ElementItem(index As Integer) As IElement Implements IElementCollection.Item
            Get
                Throw New NotSupportedException()
            End Get
            Set(value As IElement)
                Throw New NotSupportedException()
            End Set
        End Property
        Public Property NodeItem(index As Integer) As INode Implements INodeList.Item
            Get
                Throw New NotSupportedException()
            End Get
            Set(value As INode)
                Throw New NotSupportedException()
            End Set
        End Property
    End Class
End Namespace
