''' <summary>
''' Serves the pages under pages/ on 127.0.0.1, keeps the paths asked for, and gives each test
''' empty settings, an empty data folder and the "C:\Users\" folder that frmPortalSetup lists.
''' </summary>
Public Module TestSite
    Public ReadOnly Requests As New List(Of String)
    Public BaseUrl As String
    Public DataFolder As String
    Private listener As HttpListener
    ' Page text by path; a test may add a changed copy of a page under another path.
    Public ReadOnly Routes As New Dictionary(Of String, String)

    Public Sub Fresh()
        If listener Is Nothing Then
            Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            BaseUrl = "http://127.0.0.1:" & CType(probe.LocalEndpoint, IPEndPoint).Port & "/"
            probe.Stop()
            listener = New HttpListener()
            listener.Prefixes.Add(BaseUrl)
            listener.Start()
            Dim server As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
            server.Start()
        End If
        Try
            DeleteSetting("QuickDOC")
        Catch ex As ArgumentException
        End Try
        DataFolder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Directory.CreateDirectory(DataFolder)
        SaveSetting("QuickDOC", "NLM", "MyCDrive", DataFolder & "/")
        SaveSetting("QuickDOC", "NLM", "DOCLINE_HTTP", BaseUrl)
        Routes.Clear()
        Routes("/docline/requests/library/LIB/borrowing/search/") = Page("search.html")
        Routes("/docline/requests/library/LIB/borrowing/88/printer_friendly/") = Page("borrow.html")
        Routes("/docline/requests/library/LIB/lending/77/printer_friendly/") = Page("lend.html")
        Directory.CreateDirectory("C:\Users\")
        resultPagesProcessed.Clear()
        recieptsProcessed.Clear()
        Requests.Clear()
        getString()
    End Sub

    Private Sub Serve()
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            SyncLock Requests
                Requests.Add(context.Request.Url.PathAndQuery)
            End SyncLock
            Dim html As String = Nothing
            Dim body As Byte() = {}
            If Routes.TryGetValue(context.Request.Url.AbsolutePath, html) Then
                body = Text.Encoding.UTF8.GetBytes(html)
            Else
                context.Response.StatusCode = 404
            End If
            context.Response.OutputStream.Write(body, 0, body.Length)
            context.Response.Close()
        Loop
    End Sub

    Public Function Page(name As String) As String
        Return File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "pages", name))
    End Function

    Public Function Url(page As String) As String
        Return BaseUrl & "docline/requests/library/LIB/" & page
    End Function

    ' A data file such as "QDLoan\QDPLData.txt"; Mono keeps the backslash in the file name.
    Public Function Data(name As String) As String
        Dim file As String = Path.Combine(DataFolder, name)
        Return If(IO.File.Exists(file), IO.File.ReadAllText(file), "")
    End Function

    Public Function Load(page As String) As HtmlDocument
        Dim browser As New WebBrowser()
        browser.Navigate(Url(page))
        Return browser.Document
    End Function
End Module

''' <summary>
''' Each test starts from Fresh() and closes the forms it opened.
''' </summary>
Public MustInherit Class FreshTest
    Implements IDisposable

    Public Sub New()
        Fresh()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each form As Form In Application.OpenForms.Cast(Of Form).ToList()
            form.Dispose()
        Next
    End Sub
End Class
