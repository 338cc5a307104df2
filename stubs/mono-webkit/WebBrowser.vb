' STAND-IN: a plain browser engine for Mono's Windows Forms WebBrowser control, loaded by Mono
' when MONO_BROWSER_ENGINE=webkit. It renders nothing: it loads about:blank, file:// and http://
' pages, parses them with HtmlAgilityPack and raises the load events at once. Each class holds only
' the members that Mono's Windows Forms calls for this program; EngineProxy hands it out as the
' Mono.WebBrowser interface it stands for, and every other member of that interface throws
' NotSupportedException.

Namespace Mono.WebKit
    ''' <summary>
    ''' The engine that Mono creates by this name and uses as an IWebBrowser. Visual Basic can't
    ''' declare IWebBrowser's CreateNewWindow event, whose handler returns a value, so the class is
    ''' handed out as a proxy to an Engine.
    ''' </summary>
    <EngineProxy>
    Public Class WebBrowser
        Inherits ContextBoundObject
    End Class

    Public Class EngineProxyAttribute
        Inherits ProxyAttribute
        Public Overrides Function CreateInstance(serverType As Type) As MarshalByRefObject
            Return CType(EngineProxy.Present(GetType(IWebBrowser), New Engine()), MarshalByRefObject)
        End Function
    End Class

    Public Class EngineProxy
        Inherits RealProxy
        Implements IRemotingTypeInfo

        Private ReadOnly target As Object

        Public Sub New(presentedAs As Type, target As Object)
            MyBase.New(presentedAs)
            Me.target = target
        End Sub

        Public Shared Function Present(presentedAs As Type, target As Object) As Object
            Return New EngineProxy(presentedAs, target).GetTransparentProxy()
        End Function

        ' A call goes to the target's member of the same name and signature. Events that the target
        ' never raises are not kept; any other member it lacks throws NotSupportedException.
        Public Overrides Function Invoke(msg As IMessage) As IMessage
            If TypeOf msg Is IConstructionCallMessage Then Return New Constructed()
            Dim callMessage As IMethodCallMessage = CType(msg, IMethodCallMessage)
            Dim method As Reflection.MethodInfo = target.GetType().GetMethod(callMessage.MethodName, CType(callMessage.MethodSignature, Type()))
            If method Is Nothing AndAlso (callMessage.MethodName.StartsWith("add_") OrElse callMessage.MethodName.StartsWith("remove_")) Then
                Return New ReturnMessage(Nothing, Nothing, 0, Nothing, callMessage)
            ElseIf method Is Nothing Then
                Return New ReturnMessage(New NotSupportedException(callMessage.MethodName), callMessage)
            End If
            Try
                Return New ReturnMessage(method.Invoke(target, callMessage.Args), Nothing, 0, Nothing, callMessage)
            Catch ex As Reflection.TargetInvocationException
                Return New ReturnMessage(ex.InnerException, callMessage)
            End Try
        End Function

        Public Function CanCastTo(fromType As Type, o As Object) As Boolean Implements IRemotingTypeInfo.CanCastTo
            Return fromType.IsAssignableFrom(GetProxiedType())
        End Function
        Public Property TypeName As String Implements IRemotingTypeInfo.TypeName
    End Class

    ''' <summary>
    ''' The answer to the proxy's construction call: Mono reads only that nothing failed.
    ''' </summary>
    Public Class Constructed
        Implements IConstructionReturnMessage
        Public ReadOnly Property Properties As IDictionary Implements IMessage.Properties
        Public ReadOnly Property Count As Integer Implements IMethodMessage.ArgCount, IMethodReturnMessage.OutArgCount
        Public ReadOnly Property Values As Object() Implements IMethodMessage.Args, IMethodReturnMessage.OutArgs
        Public ReadOnly Property HasVarArgs As Boolean Implements IMethodMessage.HasVarArgs
        Public ReadOnly Property LogicalCallContext As LogicalCallContext Implements IMethodMessage.LogicalCallContext
        Public ReadOnly Property MethodBase As Reflection.MethodBase Implements IMethodMessage.MethodBase
        Public ReadOnly Property Text As String Implements IMethodMessage.MethodName, IMethodMessage.TypeName, IMethodMessage.Uri
        Public ReadOnly Property Value As Object Implements IMethodMessage.MethodSignature, IMethodReturnMessage.ReturnValue
        Public ReadOnly Property Failure As System.Exception Implements IMethodReturnMessage.Exception
        Public Function GetArg(index As Integer) As Object Implements IMethodMessage.GetArg, IMethodReturnMessage.GetOutArg
            Return Nothing
        End Function
        Public Function GetArgName(index As Integer) As String Implements IMethodMessage.GetArgName, IMethodReturnMessage.GetOutArgName
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' IWebBrowser, and its INavigation.
    ''' </summary>
    Public Class Engine
        Private currentDocument As Document
        Private ReadOnly currentWindow As New Window(Me)
        Private ReadOnly presentedNavigation As INavigation = CType(EngineProxy.Present(GetType(INavigation), Me), INavigation)

        Public Function Load(handle As IntPtr, width As Integer, height As Integer) As Boolean
            Return True
        End Function

        ' Called by Windows Forms on resize, focus and dispose: nothing to do without a renderer.
        Public Sub Resize(width As Integer, height As Integer)
        End Sub
        Public Sub Activate()
        End Sub
        Public Sub Deactivate()
        End Sub
        Public Sub FocusIn(focus As FocusOption)
        End Sub
        Public Sub FocusOut()
        End Sub
        Public Sub Shutdown()
        End Sub

        Public ReadOnly Property Document As IDocument
            Get
                Return If(currentDocument Is Nothing, Nothing, CType(currentDocument.Presented, IDocument))
            End Get
        End Property
        Public ReadOnly Property Window As IWindow
            Get
                Return currentWindow.Presented
            End Get
        End Property
        Public ReadOnly Property Navigation As INavigation
            Get
                Return presentedNavigation
            End Get
        End Property

        ''' <summary>
        ''' Loads the page, then raises LoadStarted, LoadCommited and LoadFinished before it returns.
        ''' A page that fails to load finishes as a short page that says why.
        ''' </summary>
        Public Sub Go(url As String)
            Dim started As New LoadStartedEventArgs(url, "")
            RaiseEvent LoadStarted(Me, started)
            If started.Cancel Then Return
            Dim html As String
            Try
                If url = "about:blank" Then
                    html = "<html><head></head><body></body></html>"
                ElseIf url.StartsWith("file:", StringComparison.OrdinalIgnoreCase) Then
                    html = IO.File.ReadAllText(New Uri(url).LocalPath)
                Else
                    Using client As New WebClient()
                        client.Encoding = Text.Encoding.UTF8
                        html = client.DownloadString(url)
                    End Using
                End If
            Catch ex As System.Exception
                html = "<html><body><p>The page could not be loaded: " & WebUtility.HtmlEncode(ex.Message) & "</p></body></html>"
            End Try
            currentDocument = New Document(html, url, currentWindow)
            RaiseEvent LoadCommited(Me, New LoadCommitedEventArgs(url))
            RaiseEvent LoadFinished(Me, New LoadFinishedEventArgs(url))
        End Sub

        Public Event LoadStarted As LoadStartedEventHandler
        Public Event LoadCommited As LoadCommitedEventHandler
        Public Event LoadFinished As LoadFinishedEventHandler
    End Class
End Namespace
