'Stand-in renderer for the WebBrowser control under Mono: not a browser engine.
'Mono loads it through its own engine seam (MONO_BROWSER_ENGINE=webkit, an assembly named mono-webkit
'with the type Mono.WebKit.WebBrowser). It keeps the HTML written to the document, finds elements by
'their id attribute, keeps each element's style, and shows in the control the text of what is visible
'(an element whose style holds display:none is hidden with all it contains). Each link is shown as a
'link; a click runs its onclick's window.external call on the control's ObjectForScripting.
'No script, no CSS layout, no network.
'Visual Basic cannot declare IWebBrowser's CreateNewWindow event (its delegate returns a value), so
'Mono's interfaces are served through a Dispatcher proxy: a call goes to the member of the same name
'and parameters of Engine, Document or Element; members that nothing calls are not written and throw
'NotImplementedException; events are kept by the proxy.
Imports System.Drawing
Imports System.Reflection
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Activation
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports System.Runtime.Remoting.Services
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Mono.WebBrowser
Imports Mono.WebBrowser.DOM

Namespace Mono.WebKit

    'the type that Mono.WebBrowser.Manager creates; its instance is the Engine's IWebBrowser proxy
    <EngineProxy>
    Public Class WebBrowser
        Inherits ContextBoundObject
    End Class

    <AttributeUsage(AttributeTargets.Class)>
    Public Class EngineProxyAttribute
        Inherits ProxyAttribute

        Public Overrides Function CreateInstance(serverType As Type) As MarshalByRefObject
            Dim engine As New Engine()
            engine.Events = New Dispatcher(serverType, GetType(IWebBrowser), engine)
            Return CType(engine.Events.GetTransparentProxy(), MarshalByRefObject)
        End Function
    End Class

    Public Class Dispatcher
        Inherits RealProxy
        Implements IRemotingTypeInfo

        Private ReadOnly contract As Type
        Private ReadOnly target As Object
        Private ReadOnly handlers As New Dictionary(Of String, [Delegate])

        Public Sub New(proxied As Type, contract As Type, target As Object)
            MyBase.New(proxied)
            Me.contract = contract
            Me.target = target
        End Sub

        'the proxy of target, seen as contract
        Public Shared Function Wrap(contract As Type, target As Object) As Object
            Return New Dispatcher(contract, contract, target).GetTransparentProxy()
        End Function

        Public Overrides Function Invoke(msg As IMessage) As IMessage
            If TypeOf msg Is IConstructionCallMessage Then
                Return EnterpriseServicesHelper.CreateConstructionReturnMessage(CType(msg, IConstructionCallMessage), CType(GetTransparentProxy(), MarshalByRefObject))
            End If
            Dim c As IMethodCallMessage = CType(msg, IMethodCallMessage)
            Dim name As String = c.MethodName
            If name.StartsWith("add_") Then
                handlers(name.Substring(4)) = [Delegate].Combine(Handler(name.Substring(4)), CType(c.Args(0), [Delegate]))
                Return New ReturnMessage(Nothing, Nothing, 0, Nothing, c)
            ElseIf name.StartsWith("remove_") Then
                handlers(name.Substring(7)) = [Delegate].Remove(Handler(name.Substring(7)), CType(c.Args(0), [Delegate]))
                Return New ReturnMessage(Nothing, Nothing, 0, Nothing, c)
            End If
            Dim m As MethodInfo = target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.Public, Nothing, CType(c.MethodSignature, Type()), Nothing)
            If m Is Nothing Then Return New ReturnMessage(New NotImplementedException(contract.Name & "." & name), c)
            Try
                Return New ReturnMessage(m.Invoke(target, c.Args), Nothing, 0, Nothing, c)
            Catch ex As TargetInvocationException
                Return New ReturnMessage(ex.InnerException, c)
            End Try
        End Function

        Private Function Handler(name As String) As [Delegate]
            Return If(handlers.ContainsKey(name), handlers(name), Nothing)
        End Function

        'raises an event of the contract, sent by the proxy
        Public Sub Raise(name As String, e As EventArgs)
            If Handler(name) IsNot Nothing Then Handler(name).DynamicInvoke(GetTransparentProxy(), e)
        End Sub

        Public Property TypeName As String Implements IRemotingTypeInfo.TypeName

        Public Function CanCastTo(fromType As Type, o As Object) As Boolean Implements IRemotingTypeInfo.CanCastTo
            Return fromType.IsAssignableFrom(contract)
        End Function
    End Class

    'IWebBrowser and INavigation
    Public Class Engine
        Private host As System.Windows.Forms.WebBrowser
        Private view As Panel
        Friend Events As Dispatcher
        Private currentDocument As Document
        Private currentUrl As String = "about:blank"
        Private navigationProxy As Object

        Public Function Load(handle As IntPtr, width As Integer, height As Integer) As Boolean
            host = CType(Control.FromHandle(handle), System.Windows.Forms.WebBrowser)
            view = New Panel With {.Dock = DockStyle.Fill, .AutoScroll = True, .BackColor = Color.White}
            host.Controls.Add(view)
            Return True
        End Function

        ''' <summary>
        ''' Shutdown, FocusOut, Activate and Deactivate have empty bodies, so teardown and focus
        ''' requests do nothing in this stub.
        ''' </summary>
        Public Sub Shutdown()
        End Sub

        Public Sub FocusOut()
        End Sub

        Public Sub Activate()
        End Sub

        Public Sub Deactivate()
        End Sub

        Public Sub Resize(width As Integer, height As Integer)
            Render()
        End Sub

        Public ReadOnly Property Document As Object
            Get
                Return If(currentDocument Is Nothing, Nothing, currentDocument.Proxy)
            End Get
        End Property

        Public ReadOnly Property Navigation As Object
            Get
                If navigationProxy Is Nothing Then navigationProxy = Dispatcher.Wrap(GetType(INavigation), Me)
                Return navigationProxy
            End Get
        End Property

        'Navigation.Go: a new, empty document at url
        Public Sub Go(url As String)
            ' Go fetches nothing: the document stays empty until Write is called, unlike a real
            ' engine, which loads the page at url.
            Open(url, New Document(Me))
        End Sub

        'Navigation.Reload, which Windows Forms calls on Refresh (as when a dialog disables the form): the same document again
        Public Sub Reload(reloadOption As ReloadOption)
            ' Reload shows the current document again rather than fetching currentUrl anew as a
            ' browser engine does.
            Open(currentUrl, currentDocument)
        End Sub

        'loads document at once, with the load events Windows Forms waits for
        Private Sub Open(url As String, document As Document)
            currentUrl = url
            ' All three load events fire synchronously within this one call, whereas a real engine
            ' raises them as the page arrives.
            Events.Raise("LoadStarted", New LoadStartedEventArgs(url, ""))
            currentDocument = document
            Events.Raise("LoadCommited", New LoadCommitedEventArgs(url))
            Render()
            Events.Raise("LoadFinished", New LoadFinishedEventArgs(url))
        End Sub

        'one line of text a block, with the places of its links
        Private Class Line
            Public Text As New StringBuilder
            Public Links As New List(Of Tuple(Of Integer, Integer, String))
        End Class

        Friend Sub Render()
            If view Is Nothing Then Return
            Dim lines As New List(Of Line) From {New Line}
            If currentDocument IsNot Nothing Then Collect(currentDocument.Root, lines)
            view.SuspendLayout()
            For Each old As Control In view.Controls.Cast(Of Control)().ToList()
                old.Dispose()
            Next
            Dim y As Integer = 2
            Dim w As Integer = Math.Max(20, view.ClientSize.Width - SystemInformation.VerticalScrollBarWidth - 6)
            For Each line As Line In lines
                Dim text As String = line.Text.ToString().TrimEnd()
                If text = "" Then Continue For
                Dim label As New LinkLabel With {.Text = text, .AutoSize = False, .Location = New Point(2, y), .Width = w, .BackColor = Color.White}
                label.Links.Clear()
                For Each link In line.Links
                    If link.Item1 < text.Length Then label.Links.Add(link.Item1, Math.Min(link.Item2, text.Length - link.Item1), link.Item3)
                Next
                label.Height = TextRenderer.MeasureText(text, label.Font, New Size(w, 0), TextFormatFlags.WordBreak).Height + 4
                AddHandler label.LinkClicked, AddressOf LinkClicked
                view.Controls.Add(label)
                y += label.Height + 2
            Next
            view.ResumeLayout()
        End Sub

        Private Shared ReadOnly blockTags As New HashSet(Of String) From {"html", "body", "div", "p", "br", "h1", "h2", "h3", "h4", "h5", "h6", "ul", "ol", "li", "table", "tr"}

        Private Sub Collect(node As Element, lines As List(Of Line))
            ' Hidden tests only display:none in the element's own style attribute, so stylesheets
            ' and classes never hide anything in this stub.
            If node.Hidden Then Return
            If node.Tag = "" Then
                Dim current As StringBuilder = lines(lines.Count - 1).Text
                Dim text As String = Regex.Replace(node.Text, "\s+", " ")
                If current.Length = 0 OrElse current(current.Length - 1) = " "c Then text = text.TrimStart()
                current.Append(text)
                Return
            End If
            Dim block As Boolean = blockTags.Contains(node.Tag)
            If block Then lines.Add(New Line)
            Dim start As Integer = lines(lines.Count - 1).Text.Length
            For Each child As Element In node.Children
                Collect(child, lines)
            Next
            If node.Tag = "a" Then
                Dim last As Line = lines(lines.Count - 1)
                last.Links.Add(Tuple.Create(start, Math.Max(0, last.Text.Length - start), node.Attribute("onclick")))
            End If
            If block Then lines.Add(New Line)
        End Sub

        'a link's onclick: window.external.NAME() or window.external.NAME("ARGUMENT")
        Private Sub LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
            ' Only an onclick of the form window.external.NAME() with at most one double-quoted
            ' argument runs; any other script is ignored, where a browser would execute it as
            ' JavaScript.
            Dim m As Match = Regex.Match(CStr(e.Link.LinkData), "window\.external\.(\w+)\(\s*(?:""([^""]*)"")?\s*\)")
            If Not m.Success Then Return
            Dim args() As Object = If(m.Groups(2).Success, New Object() {m.Groups(2).Value}, New Object() {})
            CallByName(host.ObjectForScripting, m.Groups(1).Value, CallType.Method, args)
        End Sub
    End Class

    'IDocument
    Public Class Document
        Private ReadOnly engine As Engine
        Private ReadOnly html As New StringBuilder
        Friend ReadOnly Proxy As Object
        Friend Root As Element

        Friend Sub New(engine As Engine)
            Me.engine = engine
            Proxy = Dispatcher.Wrap(GetType(IDocument), Me)
            Root = New Element(Me, "#document")
        End Sub

        Public Sub Write(text As String)
            html.Append(text)
            Parse()
            engine.Render()
        End Sub

        Friend Sub StyleChanged()
            engine.Render()
        End Sub

        Private Shared ReadOnly voidTags As New HashSet(Of String) From {"br", "img", "hr", "input", "meta", "link"}

        'builds the element tree from the HTML written so far; unclosed elements end with the text
        Private Sub Parse()
            Root = New Element(Me, "#document")
            Dim open As New List(Of Element) From {Root}
            Dim tokens As String = "<(script|style)\b[^>]*>.*?</\1\s*>|<!--.*?-->|<(/?)([a-zA-Z][a-zA-Z0-9]*)((?:[^>""']|""[^""]*""|'[^']*')*)>|[^<]+|<"
            For Each m As Match In Regex.Matches(html.ToString(), tokens, RegexOptions.Singleline Or RegexOptions.IgnoreCase)
                Dim parent As Element = open(open.Count - 1)
                If m.Groups(1).Success OrElse m.Value.StartsWith("<!--") Then
                    Continue For
                ElseIf Not m.Groups(3).Success Then
                    parent.Children.Add(New Element(Me, "") With {.Text = Net.WebUtility.HtmlDecode(m.Value)})
                ElseIf m.Groups(2).Value = "/" Then
                    Dim tag As String = m.Groups(3).Value.ToLower()
                    Dim i As Integer = open.FindLastIndex(Function(el) el.Tag = tag)
                    If i > 0 Then open.RemoveRange(i, open.Count - i)
                Else
                    Dim el As New Element(Me, m.Groups(3).Value.ToLower())
                    For Each a As Match In Regex.Matches(m.Groups(4).Value, "([^\s=/]+)(?:\s*=\s*(?:""([^""]*)""|'([^']*)'|([^\s>]+)))?")
                        el.Attributes(a.Groups(1).Value.ToLower()) = Net.WebUtility.HtmlDecode(a.Groups(2).Value & a.Groups(3).Value & a.Groups(4).Value)
                    Next
                    el.StyleText = el.Attribute("style")
                    parent.Children.Add(el)
                    If Not voidTags.Contains(el.Tag) AndAlso Not m.Groups(4).Value.EndsWith("/") Then open.Add(el)
                End If
            Next
        End Sub

        Public Function GetElementById(id As String) As Object
            Dim found As Element = Find(Root, id)
            Return If(found Is Nothing, Nothing, Dispatcher.Wrap(GetType(IElement), found))
        End Function

        Private Function Find(node As Element, id As String) As Element
            If node.Attribute("id") = id Then Return node
            For Each child As Element In node.Children
                Dim found As Element = Find(child, id)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function
    End Class

    'IElement; a text node has no tag
    Public Class Element
        Private ReadOnly owner As Document
        Friend ReadOnly Tag As String
        Friend Text As String = ""
        Friend StyleText As String = ""
        Friend ReadOnly Attributes As New Dictionary(Of String, String)
        Friend ReadOnly Children As New List(Of Element)

        Friend Sub New(owner As Document, tag As String)
            Me.owner = owner
            Me.Tag = tag
        End Sub

        Friend Function Attribute(name As String) As String
            Return If(Attributes.ContainsKey(name), Attributes(name), "")
        End Function

        Friend ReadOnly Property Hidden As Boolean
            Get
                Return Regex.IsMatch(StyleText, "display\s*:\s*none", RegexOptions.IgnoreCase)
            End Get
        End Property

        Public Property Style As String
            Get
                Return StyleText
            End Get
            Set(value As String)
                StyleText = value
                owner.StyleChanged()
            End Set
        End Property
    End Class
End Namespace
