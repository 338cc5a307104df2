' Hosts a WebBrowser and reacts to each finished page load. A blank page closes the form, and a
' pubmedcentral page makes the form fill the primary screen's working area. Other pages are kept
' in the doc and win fields and passed to importReceipt. importReceipt hands printer-friendly
' request pages to ParseReciept, choosing the lending or borrowing route from the URL path. The
' same URL tests show btnImport, so the user can run the import again. parseDoc and printReceipt
' are separate public entry points that take a document from the caller.
Imports System.Drawing.Printing

Public Class frmWB
    ''' <summary>
    ''' Set by the DocumentCompleted handler for non-blank pages, and cleared when about:blank loads
    ''' or in Form_Unload.
    ''' </summary>
    Private WithEvents doc As HtmlDocument
    Private WithEvents win As HtmlWindow

    Enum DocType
        Receipt_Borrow
        Receipt_Lend
    End Enum

    Private docToPrint As New PrintDocument()

    Private Sub Form_Load()
    End Sub
    Private Sub Form_Resize()
        On Error Resume Next
        ' Keeps the browser 100 pixels smaller than the form in each direction; any error from
        ' these assignments is ignored.
        WebBrowser1.Width = Width - 100
        WebBrowser1.Height = Height - 100
    End Sub
    Private Sub Form_Unload(ByVal Cancel As Integer)
        On Error Resume Next
        If Not (win Is Nothing) Then
            win = Nothing
        End If
        If Not (doc Is Nothing) Then
            doc = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Draws only a fixed message in 35-point Arial at (10,10) and uses nothing from the browser
    ''' page.
    ''' </summary>
    Private Sub document_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        Dim text As String = "In document_PrintPage method."

        Dim printFont As New Font("Arial", 35, FontStyle.Regular)

        ' Draw the content.
        e.Graphics.DrawString(text, printFont, Brushes.Black, 10, 10)

    End Sub
    Private Sub WebBrowser1_DocumentComplete(sender As Object, e As WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted
        On Error Resume Next
        Dim xdoc As HtmlDocument

        xdoc = WebBrowser1.Document
        win = xdoc.Window
        ' InStr returns a position, and any nonzero position counts as True, so a URL containing
        ' ".pubmedcentral." in any letter case resizes the form.
        If InStr(1, xdoc.Url.ToString, ".pubmedcentral.", CompareMethod.Text) Then
            Me.Left = 0
            Me.Width = Screen.PrimaryScreen.WorkingArea.Width
            Me.Top = 0
            Me.Height = Screen.PrimaryScreen.WorkingArea.Height
        End If
        ' A blank page closes the form instead of importing.
        If xdoc.Url.ToString = "about:blank" Then
            xdoc = Nothing
            win = Nothing
            Me.Close()
        Else
            doc = xdoc
            ' Runs on every non-blank load; it does nothing unless the URL matches one of the two
            ' request patterns.
            importReceipt()

            ' Both tests need "/requests/" and "/printer_friendly/" and differ only by "/lending/"
            ' or "/borrowing/". Lowercasing the URL makes the match case-insensitive.
            If WebBrowser1.Document.Url.ToString.ToLower.Contains("/requests/") AndAlso WebBrowser1.Document.Url.ToString.ToLower.Contains("/printer_friendly/") AndAlso WebBrowser1.Document.Url.ToString.ToLower.Contains("/lending/") Then
                btnImport.Visible = True
            ElseIf WebBrowser1.Document.Url.ToString.ToLower.Contains("/requests/") AndAlso WebBrowser1.Document.Url.ToString.ToLower.Contains("/printer_friendly/") AndAlso WebBrowser1.Document.Url.ToString.ToLower.Contains("/borrowing/") Then
                btnImport.Visible = True
            End If
        End If
    End Sub
    Private Sub LinkClicked(sender As Object, e As EventArgs)
        Dim text = WebBrowser1.Document.ActiveElement
    End Sub
    Public Sub printReceipt(ByVal doc As HtmlDocument)
        Dim getElement As HtmlElementCollection = doc.GetElementsByTagName("input")

        For Each elm As HtmlElement In getElement
            ' Only inputs whose value is exactly "Print Request" get a print handler.
            If elm.GetAttribute("value") = "Print Request" Then
                printClicked(elm)
            End If
        Next
    End Sub
    Public Sub printClicked(ByVal element As HtmlElement)

        ' The handler opens the print dialog for the whole browser page, not just the clicked
        ' element; exceptions go to logErr and are not rethrown.
        AddHandler element.Click, Sub(ByVal sender2 As Object, ByVal EventArgs2 As HtmlElementEventArgs)

                                      Try
                                          WebBrowser1.ShowPrintDialog()
                                      Catch ex As Exception
                                          logErr(ex.ToString)
                                      End Try

                                  End Sub
    End Sub
    Public Sub parseDoc(doc As HtmlDocument, dType As DocType)
        Dim destination As String
        Dim strFilename As String


        ' The output path is gstrMyCDrive followed directly by "QDBorrow\QDPBData.txt", so
        ' gstrMyCDrive must already end with a path separator.
        destination = gstrMyCDrive & "QDBorrow\"

        strFilename = "QDPBData.txt"
        Dim elementCollection As HtmlElementCollection


        Try
            ' Only Receipt_Borrow writes anything. Any exception is logged.
            Select Case dType
                Case DocType.Receipt_Borrow 'BorrowReceipt
                    elementCollection = doc.GetElementsByTagName("div")

                    For Each elmnt As HtmlElement In elementCollection


                        ' In the WebBrowser DOM, a class attribute is read through the name
                        ' "className".
                        If elmnt.GetAttribute("className") = "request" Then
                            If elmnt.InnerText.Contains("Citation") Then
                                ' Puts a colon after the first "Citation" (8 characters long), so
                                ' "Citation Smith" becomes "Citation: Smith". Assigning InnerText
                                ' also changes the live page.
                                elmnt.InnerText = elmnt.InnerText.Insert(elmnt.InnerText.IndexOf("Citation") + 8, ":")
                            End If
                            ' Opens the file in append mode once per matching div, and each record
                            ' is written between line breaks.
                            Dim oWriter As New IO.StreamWriter(destination & strFilename, True)
                            oWriter.WriteLine()
                            oWriter.Write(elmnt.InnerText)
                            oWriter.WriteLine()
                            oWriter.Close()
                        End If
                    Next
            End Select
        Catch ex As Exception
            logErr("[parseDoc]" & ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the requested URL in a new frmWB; Cancel and ppDisp are not changed.
    ''' </summary>
    Private Sub wb_NewWindow3(ByRef ppDisp As Object, ByRef Cancel As Boolean, ByVal dwFlags As Long, ByVal bstrUrlContext As String, ByVal bstrUrl As String)
        Dim wbw As New frmWB
        wbw.WebBrowser1.Navigate(bstrUrl)

        wbw.Visible = True
    End Sub
    Private Sub WebBrowser1_OnVisible(ByVal Visible As Boolean)
        On Error Resume Next
        WebBrowser1.Width = Me.Width - 100
        WebBrowser1.Height = Me.Height - 100

    End Sub
    Private Sub win_onload()
    End Sub

    Private Sub win_onunload()
    End Sub
    Private Sub importReceipt()
        Dim pr As New ParseReciept

        If WebBrowser1.Document.Url.ToString.ToLower.Contains("/requests/") AndAlso WebBrowser1.Document.Url.ToString.ToLower.Contains("/printer_friendly/") AndAlso WebBrowser1.Document.Url.ToString.ToLower.Contains("/lending/") Then
            ' Lending receipts are parsed straight from the current document.
            pr.parseLendRecieptDoc(WebBrowser1.Document)
            lblMsg.Text = "Receipt Saved For QuickDoc In " & gstrLoanFolder
        ElseIf WebBrowser1.Document.Url.ToString.ToLower.Contains("/requests/") AndAlso WebBrowser1.Document.Url.ToString.ToLower.Contains("/printer_friendly/") AndAlso WebBrowser1.Document.Url.ToString.ToLower.Contains("/borrowing/") Then
            Dim libName
            If String.IsNullOrWhiteSpace(gstrLIBID) Then
                ' Uses gstrLIBID when it has text; otherwise it uses the URL text between
                ' "library/" and "/borrowing".
                libName = findTextBetweenTwoStrings(WebBrowser1.Document.Url.ToString, "library/", "/borrowing")
            Else
                libName = gstrLIBID
            End If
            ' Takes the request id from the URL text after "request_id_list=".
            Dim requestID = findTextBefoeAfterString(WebBrowser1.Document.Url.ToString, "after", "request_id_list=")
            ' The base URL comes from the stored DOCLINE_HTTP setting, with a default. The
            ' parser's own browser then loads the borrowing search for this request.
            pr.WebBrowserPages.Navigate(GetSetting("QuickDOC", "NLM", "DOCLINE_HTTP", "https://docline.gov/") & "docline/requests/library/" & libName & "/borrowing/search/?request_info=" & requestID)

            lblMsg.Visible = True
            lblMsg.Text = "Receipt Saved For QuickDoc In " & gstrBorrowFolder
        End If
    End Sub

 
    ''' <summary>
    ''' Runs the same import as the automatic one after page load, against the current document.
    ''' </summary>
    Private Sub btnImport_Click(sender As Object, e As EventArgs) Handles btnImport.Click
        importReceipt()
    End Sub
End Class
