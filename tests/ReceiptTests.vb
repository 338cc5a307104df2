''' <summary>
''' The receipt jobs, through frmPortal, frmWB and ParseReciept, on pages served from 127.0.0.1.
''' </summary>
Public Class ReceiptTests
    Inherits FreshTest

    ''' <summary>
    ''' The test server routes by path alone and ignores the query string, so these strings only
    ''' have to match the routes that Fresh() registers.
    ''' </summary>
    Private Const LendReceipt As String = "lending/77/printer_friendly/?request_id_list=77"
    Private Const BorrowReceipt As String = "borrowing/88/printer_friendly/?request_id_list=88"
    Private Const Search As String = "borrowing/search/?request_info=88"
    Private Shared ReadOnly NL As String = Environment.NewLine

    ''' <summary>
    ''' The form is shown before navigating. The engine raises its load events before Go returns, so
    ''' the data files that the page's handlers write can be read as soon as this returns.
    ''' </summary>
    Private Function Open(page As String) As frmWB
        Dim wb As New frmWB()
        wb.Show()
        wb.WebBrowser1.Navigate(Url(page))
        Return wb
    End Function

    ''' <summary>
    ''' Counts literal, non-overlapping matches; Regex.Escape keeps dots and other symbols in
    ''' receipt text from acting as pattern syntax.
    ''' </summary>
    Private Shared Function Count(text As String, part As String) As Integer
        Return Regex.Matches(text, Regex.Escape(part)).Count
    End Function

    <Fact>
    Public Sub PortalOpensTheChosenDoclineAddress()
        ' Only the second address is saved and currentDoclineUrl is left unset, so the click must
        ' take the default "rbl2" branch.
        SaveSetting("QuickDOC", "NLM", "DOCLINE6_HTTP", BaseUrl & "six/")
        Dim portal As New frmPortal()
        portal.Show()
        portal.btnDocline.PerformClick()
        ' Each click opens another frmWB, so Last() is the one just opened.
        Assert.Equal(BaseUrl & "six/", Application.OpenForms.OfType(Of frmWB).Last().WebBrowser1.Document.Url.ToString())
        ' "rbl1" switches the click to DOCLINE_HTTP, which Fresh() set to BaseUrl.
        SaveSetting("QuickDOC", "NLM", "currentDoclineUrl", "rbl1")
        portal.btnDocline.PerformClick()
        Assert.Equal(BaseUrl, Application.OpenForms.OfType(Of frmWB).Last().WebBrowser1.Document.Url.ToString())
        portal.btnSetup.PerformClick()
        Assert.Single(Application.OpenForms.OfType(Of frmPortalSetup))
    End Sub

    <Fact>
    Public Sub LendingReceiptIsSavedWithItsUpdate()
        Dim wb As frmWB = Open(LendReceipt)
        Dim receipt As String = Data("QDLoan\QDPLData.txt")
        Assert.Contains("Citation: Heart J 2026", receipt)
        Assert.Contains(NL & "    DOCLINE:   RUSH" & NL, receipt)
        Assert.Contains(NL & "  Email" & NL, receipt)
        ' The trailing spaces belong to the expected receipt line.
        Assert.Contains("Request #77 Dec. 15, 2026   " & NL, receipt)
        Assert.Equal("Receipt Saved For QuickDoc In " & gstrLoanFolder, wb.lblMsg.Text)
        Assert.True(wb.btnImport.Visible)
        ' A rejection reason on the receipt produces the update file, with the receipt's date
        ' written in day, month-abbreviation, year form.
        Dim update As String = Data("QDLoan\LendUpdt.txt")
        Assert.Contains(" DOCLINE Requests Updated - 15-Dec-2026", update)
        Assert.Contains("Request # Action Method/Reason" & NL & "77 Rejected NOS - Not on Shelf", update)
    End Sub

    <Fact>
    Public Sub BorrowingReceiptOpensTheSearchPageAndSavesItsReceipts()
        Dim wb As frmWB = Open(BorrowReceipt)
        ' Opening the borrowing receipt makes the program fetch the search page; Requests holds
        ' the path and query of every request the server received.
        Assert.Contains("/docline/requests/library/LIB/" & Search, Requests)
        Assert.Equal("Receipt Saved For QuickDoc In " & gstrBorrowFolder, wb.lblMsg.Text)
        Dim receipt As String = Data("QDBorrow\QDPBData.txt")
        Assert.Contains("Routing Reason: Routed to MDUNIV", receipt)
        Assert.Contains("Citation: Lancet 2026", receipt)
        Assert.Contains("   Request #88", receipt)
        Assert.DoesNotContain("Latest Route:", receipt)
        Dim cancel As String = Data("QDBorrow\Cancel.txt")
        ' The cancel file uses the machine's short date format, so the expected text is built with
        ' ToShortDateString rather than written as fixed text.
        Assert.Contains("DOCLINE Requests Updated - " & New Date(2026, 12, 14).ToShortDateString(), cancel)
        Assert.Contains("88 Canceled", cancel)
        ' The lending receipt linked from the same search page takes the date that page gave.
        Assert.Contains("Citation: Heart J 2026", Data("QDLoan\QDPLData.txt"))
        Assert.Contains(" DOCLINE Requests Updated - 13-Dec-2026", Data("QDLoan\LendUpdt.txt"))
    End Sub

    <Fact>
    Public Sub ImportButtonSavesThePageAgainAndBlankPageCloses()
        Dim wb As frmWB = Open(LendReceipt)
        ' Clearing the marker list lets the import parse the same receipt again; otherwise the
        ' marker row already recorded would stop the parse and the citation would appear only
        ' once.
        recieptsProcessed.Clear()
        wb.btnImport.PerformClick()
        Assert.Equal(2, Count(Data("QDLoan\QDPLData.txt"), "Citation: Heart J 2026"))
        ' Loading about:blank is expected to close and dispose the form.
        wb.WebBrowser1.Navigate("about:blank")
        Assert.True(wb.IsDisposed)
    End Sub

    <Fact>
    Public Sub SearchResultsOpenEveryOtherPageAndPublicAccessRepeats()
        ' searchResults is called without any form; the assertions show that it requests the
        ' second results page and fetches the linked borrowing receipt exactly once.
        ParseReciept.searchResults(Load(Search), Url(Search), "")
        Assert.Contains("/docline/requests/library/LIB/" & Search & "&page=2", Requests)
        Assert.Equal(1, Requests.Where(Function(r) r.Contains(BorrowReceipt)).Count())
        Assert.Contains("Routing Reason: Routed to MDUNIV", Data("QDBorrow\QDPBData.txt"))

        Dim pr As New ParseReciept()
        pr.WebBrowserPages.Navigate(Url(Search))
        ' The shared lists are cleared after navigating, so publicAccess treats the results as
        ' unseen and writes the borrowing receipt a second time.
        resultPagesProcessed.Clear()
        recieptsProcessed.Clear()
        pr.publicAccess()
        Assert.Equal(2, Count(Data("QDBorrow\QDPBData.txt"), "Routing Reason: Routed to MDUNIV"))
    End Sub

    <Fact>
    Public Sub LendUpdatesAreWrittenForEachCard()
        Dim pr As New ParseReciept()
        ' Each card on the search page gets its own update heading naming its reason, followed on
        ' the next line by its request number.
        pr.processLendUpdates(Load(Search))
        Dim update As String = Data("QDLoan\LendUpdt.txt")
        Assert.Contains(" DOCLINE Requests Updated - CAN - Cancelled by Borrower on 14-Dec-2026" & NL & "88", update)
        Assert.Contains(" DOCLINE Requests Updated - NOS - Not on Shelf on 13-Dec-2026" & NL & "77", update)
    End Sub

    <Fact>
    Public Sub ParseDocSavesEachRequestWithItsCitation()
        Dim wb As New frmWB()
        ' The form is never shown, so this checks that saving a receipt doesn't depend on the form
        ' being visible.
        wb.parseDoc(Load(BorrowReceipt), frmWB.DocType.Receipt_Borrow)
        Assert.Contains("Library: Main St (MDUNIV)" & vbCrLf & "Citation: Lancet 2026" & vbCrLf, Data("QDBorrow\QDPBData.txt"))
    End Sub

    <Fact>
    Public Sub PrintButtonClickReachesThePrintDialog()
        ' The log is deleted first so only this test's entries are read; logErr appends to this
        ' file beside the executable.
        Dim log As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "QDPortalErrors.log")
        File.Delete(log)
        Dim wb As New frmWB()
        wb.Show()
        Dim doc As HtmlDocument = Load(BorrowReceipt)
        wb.printReceipt(doc)
        ' RaiseEvent("onclick") reaches Node.FireEvent, which raises Click on that element; the
        ' expected log entry shows the handler attached by printReceipt ran.
        doc.GetElementsByTagName("input")(0).RaiseEvent("onclick")
        Assert.Contains("NotImplementedException", File.ReadAllText(log))
    End Sub

    <Fact>
    Public Sub CancelsAreMatchedInsideTheActionTextAndKeptOnce()
        Dim pr As New ParseReciept()
        Dim doc As HtmlDocument = Load(Search)
        ' Running the search twice checks that cancels are not added again; the expected order
        ' follows the cards on the page.
        pr.findBorrowCancels(doc)
        pr.findBorrowCancels(doc)
        Assert.Equal({"88", "77"}, pr.listCanceledBorrows)
    End Sub

    <Fact>
    Public Sub LendingReceiptRules()
        ' A reason outside the rejection list writes no update.
        Routes("/docline/requests/library/LIB/lending/79/printer_friendly/") = Page("lend.html").Replace("NOS - Not on Shelf", "XYZ - Unknown")
        ' Request 79's route serves a copy of the lending page with its reason replaced.
        Dim pr As New ParseReciept()
        pr.parseLendRecieptDoc(Load("lending/79/printer_friendly/?request_id_list=79"))
        Assert.Equal("", Data("QDLoan\LendUpdt.txt"))
        ' A receipt marker row seen before stops the parse.
        pr.parseLendRecieptDoc(Load(LendReceipt))
        ' The page for 79 is a copy of the page for 77, so the first parse already recorded the
        ' marker row; the second parse stops and the citation stays at one.
        Assert.Equal(1, Count(Data("QDLoan\QDPLData.txt"), "Citation: Heart J 2026"))
    End Sub
End Class
