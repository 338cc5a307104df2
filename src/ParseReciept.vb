''' <summary>
''' Scrapes request search-result pages and their printer-friendly receipt pages, loaded in two
''' WebBrowser controls, and appends the text to flat files in the borrow and lend folders. When a
''' results page finishes loading in WebBrowserPages, it is scanned for cancelled borrow requests
''' and lend status changes, if the matching global setting is "Yes". The results go into
''' listCanceledBorrows, dictLendUpdates and dictLendUpdatesDates, and each unseen receipt link is
''' then queued into WebBrowserReciepts one at a time. When a receipt loads, its URL picks the lend
''' or borrow parser, which reformats the table rows into a data file and uses the gathered state to
''' add update or cancel records. The scans must therefore run on a page before its receipts are
''' parsed.
''' </summary>
Public Class ParseReciept
    ''' <summary>
    ''' Folder and file name are joined by plain concatenation, so each folder value needs its
    ''' trailing separator for the files to land inside that folder.
    ''' </summary>
    Dim borrowpath = gstrBorrowFolder
    Dim lendpath = gstrLoanFolder
    Dim borrowfile = "QDPBData.txt"
    Dim borCancelFile = "Cancel.txt"
    Dim lendfile = "QDPLData.txt"
    Dim lendupdatefile = "LendUpdt.txt"
    Dim oTextStream As IO.StreamWriter
    Dim oTextStream2 As IO.StreamWriter
    ''' <summary>
    ''' Counts receipt navigations started by this instance and is never decreased, so from the
    ''' second receipt on, each navigation waits until WebBrowserReciepts is no longer busy.
    ''' </summary>
    Dim RecieptCount As Integer
    ''' <summary>
    ''' Holds the search-results page; its DocumentCompleted handler runs the scans and queues the
    ''' receipt links found on it.
    ''' </summary>
    Protected Friend WithEvents WebBrowserPages As New WebBrowser

    ''' <summary>
    ''' Holds one receipt at a time; its DocumentCompleted handler picks the lend or borrow parser
    ''' from the URL.
    ''' </summary>
    Protected Friend WithEvents WebBrowserReciepts As New WebBrowser

    ''' <summary>
    ''' Set by the parsers only when the loaded receipt's number matches a cancel or update gathered
    ''' from the results page.
    ''' </summary>
    Protected Friend currentRequestNumber, currentRequestDate As String
    Public dictCanceld As New Dictionary(Of String, String)
    ''' <summary>
    ''' Filled by findBorrowCancels without duplicates and checked by parseBorrowRecieptDoc to
    ''' decide whether to write a cancel record.
    ''' </summary>
    Public listCanceledBorrows As New List(Of String)
    Public listLendUpdates As New List(Of String)
    ''' <summary>
    ''' Keyed by request number with the latest action text; dictLendUpdatesDates shares the same
    ''' keys, and for each number the first card seen wins.
    ''' </summary>
    Public dictLendUpdates As New Dictionary(Of String, String)
    Public dictLendUpdatesDates As New Dictionary(Of String, String)
    Public processedList As List(Of String)
    ''' <summary>
    ''' Bundles a URL with the date, description and request number of one action; it is the element
    ''' type of urlProcessList and currentUrlAction.
    ''' </summary>
    Structure UrlAction
        Dim urlString As String
        Dim actionDate As String
        Dim actionDescription As String
        Dim requestNumber As String
    End Structure
    ''' <summary>
    ''' Builds a list holding the current page URL plus every pagination link that is not the
    ''' current page. Each URL is then navigated in a fresh ParseReciept, whose own
    ''' DocumentCompleted handler does the scanning. For example, if page 1 is current and buttons
    ''' link to pages 2 and 3, three instances are created. The function sets no return value, so
    ''' callers get Nothing.
    ''' </summary>
    Public Shared Function searchResults(searchPage As HtmlDocument, pageUrl As String, pageDomain As String)
        Dim nextPages As New List(Of String)
        nextPages.Add(pageUrl)
        Try
            For Each anchorEl As HtmlElement In searchPage.GetElementsByTagName("a")
                Try
                    ' The "current" button is excluded because pageUrl already heads the list;
                    ' adding it again would scan that page twice.
                    If (anchorEl.GetAttribute("href").Contains("search") AndAlso anchorEl.Parent.GetAttribute("className").Contains("page-button") AndAlso Not anchorEl.Parent.GetAttribute("className").Contains("page-button current")) Then
                        nextPages.Add(anchorEl.GetAttribute("href"))
                    End If
                Catch ex As Exception
                    logErr("[searchResults] looks like error getting className from one of the next page elements" & ex.ToString)
                End Try

            Next
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try


        For Each urlString As String In nextPages
            ' Each URL gets its own instance, so browsers, RecieptCount and the gathered lists are
            ' separate for every page and are not merged.
            Dim oPort As New ParseReciept()
            oPort.WebBrowserPages.Navigate(urlString)

        Next
    End Function
    ''' <summary>
    ''' Pauses without freezing the UI: it sleeps in 10 ms slices and pumps messages between them so
    ''' browser events keep firing. The loop runs from 0 to seconds*100 inclusive, so wait(1) is 101
    ''' slices, a little over one second plus the time spent in DoEvents.
    ''' </summary>
    Private Sub wait(ByVal seconds As Integer)
        Dim sleeps As Integer
        sleeps = seconds * 100

        For i As Integer = 0 To sleeps
            Threading.Thread.Sleep(10)
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>
    ''' Runs the same work as the WebBrowserPages DocumentCompleted handler on the page already
    ''' loaded, so it can be started from outside. Each scan has its own Try, so if one scan fails
    ''' the other scan and the link queuing still run.
    ''' </summary>
    Public Sub publicAccess()
        Try
            If gstrAutoLendUpdate = "Yes" Then
                Me.findLendUpdates(WebBrowserPages.Document)
            End If

        Catch ex As Exception
            logErr("findLendUpdates(WebBrowserPages.Document)" & ex.ToString)
        End Try
        Try
            If gstrBorrowCancelData = "Yes" Then
                Me.findBorrowCancels(WebBrowserPages.Document)
            End If

        Catch ex As Exception
            logErr("findBorrowCancels(WebBrowserPages.Document)" & ex.ToString)
        End Try

        ' Every anchor on the page is checked; only printer-friendly receipt links not queued
        ' before are sent to the receipt browser.
        Dim webLinks As HtmlElementCollection = WebBrowserPages.Document.Links
        For Each webLink As HtmlElement In webLinks
            Dim resultUrl As String = webLink.GetAttribute("href")
            ' The URL goes into resultPagesProcessed before wait(1). Application.DoEvents can run
            ' another DocumentCompleted during the pause, and the early add stops that pass from
            ' queuing the same receipt again. The pause lasts until the receipt before has loaded,
            ' so this navigation does not cancel it.
            If resultUrl.Contains("printer_friendly/?request_id_list") AndAlso Not resultPagesProcessed.Contains(resultUrl) Then
                resultPagesProcessed.Add(resultUrl)
                ' A Do...Loop While always runs its body once, so even the first receipt waits
                ' about a second before navigating.
                Do
                    wait(1)
                Loop While RecieptCount > 0 AndAlso WebBrowserReciepts.IsBusy
                WebBrowserReciepts.Navigate(resultUrl)
                RecieptCount += 1
            End If


        Next

    End Sub
    ''' <summary>
    ''' Can fire more than once for a single page, for example when frames load. The
    ''' resultPagesProcessed check below keeps a receipt from being queued twice.
    ''' </summary>
    Private Sub WebBrowserPages_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs) Handles WebBrowserPages.DocumentCompleted
        Try
            If gstrAutoLendUpdate = "Yes" Then
                findLendUpdates(WebBrowserPages.Document)

            End If


        Catch ex As Exception
            logErr("findLendUpdates(WebBrowserPages.Document)" & ex.ToString)
        End Try

        Try
            If gstrBorrowCancelData = "Yes" Then
                findBorrowCancels(WebBrowserPages.Document)
            End If

        Catch ex As Exception
            logErr("findBorrowCancels(WebBrowserPages.Document)" & ex.ToString)
        End Try
        Dim webLinks As HtmlElementCollection = WebBrowserPages.Document.Links
        For Each webLink As HtmlElement In webLinks
            Dim resultUrl As String = webLink.GetAttribute("href")
            If resultUrl.Contains("printer_friendly/?request_id_list") AndAlso Not resultPagesProcessed.Contains(resultUrl) Then
                resultPagesProcessed.Add(resultUrl)
                Do
                    wait(1)
                Loop While RecieptCount > 0 AndAlso WebBrowserReciepts.IsBusy
                WebBrowserReciepts.Navigate(resultUrl)
                RecieptCount += 1
            End If


        Next

    End Sub

    ''' <summary>
    ''' "lending" is tested first, so a URL containing both words goes to the lend parser; a URL
    ''' with neither is ignored.
    ''' </summary>
    Private Sub WebBrowserReciepts_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs) Handles WebBrowserReciepts.DocumentCompleted

        If WebBrowserReciepts.Document.Url.ToString.Contains("lending") Then
            parseLendRecieptDoc(WebBrowserReciepts.Document)
        ElseIf WebBrowserReciepts.Document.Url.ToString.Contains("borrowing") Then
            parseBorrowRecieptDoc(WebBrowserReciepts.Document)

        End If

    End Sub

    ''' <summary>
    ''' Appends one block to the borrow cancel file: a blank line, a dated header, a column header,
    ''' the line "&lt;number&gt; Canceled", and another blank line. An empty number or date is
    ''' logged and nothing is written. If the date cannot be converted, the failure is logged and
    ''' the raw text is written instead.
    ''' </summary>
    Public Sub writeBorrowCancels(ByVal requestNumber As String, ByVal dateStr As String)

        If String.IsNullOrWhiteSpace(requestNumber) Then
            logErr("request number passed to writeBorrowCancels was empty")
            Exit Sub
        End If
        If String.IsNullOrWhiteSpace(dateStr) Then
            logErr("dateStr passed to writeBorrowCancels was empty")
            Exit Sub
        End If
        Try
            dateStr = convertDateStringToMachineFormat(dateStr)
        Catch ex As Exception
            logErr("could not convertDateString(dateStr) in writeBorrowCancels; dateStr = " & dateStr)
        End Try

        ' The True argument opens the file for appending and creates it if it is missing, so
        ' earlier blocks are kept.
        Using oWriter As New IO.StreamWriter(borrowpath & borCancelFile, True)
            oWriter.WriteLine()
            oWriter.WriteLine("DOCLINE Requests Updated - " & dateStr)
            oWriter.WriteLine("Request Number Action")
            oWriter.WriteLine(requestNumber & " Canceled")
            oWriter.WriteLine()

        End Using

    End Sub
    ''' <summary>
    ''' Walks the div.results cards. The request-pk span in card-header gives the number, and the
    ''' second span of the card-body's latest-action child gives the action text. If the action
    ''' contains any cancelReasons entry, the number is added to listCanceledBorrows. Matching is a
    ''' case-sensitive substring test, so "Rejected NOS - Not on Shelf" matches through "NOS".
    ''' </summary>
    Public Sub findBorrowCancels(ByVal searchResultsPageDoc As HtmlDocument)
        Dim divTags As HtmlElementCollection = searchResultsPageDoc.GetElementsByTagName("div")
        Dim requestNumber As String = "blank"
        Dim requestAction As String = "blank"
        For Each headTag As HtmlElement In divTags
            If headTag.GetAttribute("className") = "results" Then
                For Each elnt As HtmlElement In headTag.All
                    If elnt.GetAttribute("className") = "card" Then
                        ' elnt.All lists every descendant, and each one is searched again for
                        ' nested divs, so the same card-body can be visited several times. The
                        ' Contains check below keeps duplicates out of the list.
                        For Each el As HtmlElement In elnt.All
                            Dim nested_divs As HtmlElementCollection = el.GetElementsByTagName("div")

                            For Each nestedDiv As HtmlElement In nested_divs
                                If nestedDiv.GetAttribute("className") = "card-header" Then
                                    Dim nested_spans As HtmlElementCollection = nestedDiv.GetElementsByTagName("span")

                                    For Each nestedspan As HtmlElement In nested_spans
                                        If nestedspan.GetAttribute("className") = "request-pk" Then
                                            requestNumber = nestedspan.InnerText.Trim
                                        End If
                                    Next


                                End If
                                If nestedDiv.GetAttribute("className") = "card-body" Then

                                    Dim kids As HtmlElementCollection = nestedDiv.Children
                                    For Each kid As HtmlElement In kids
                                        ' Used when no request-pk span was found. It reads the
                                        ' first leaf four levels down from the card-body's parent,
                                        ' which depends on a fixed card layout.
                                        If String.IsNullOrWhiteSpace(requestNumber) OrElse requestNumber = "blank" Then
                                            requestNumber = nestedDiv.Parent.Children(0).Children(0).Children(0).Children(0).InnerText
                                        End If
                                        If kid.GetAttribute("className") = "latest-action" Then
                                            ' Index 1 is the second span; fewer spans throw, and
                                            ' the exception passes to the caller's Try.
                                            requestAction = kid.GetElementsByTagName("span")(1).InnerText.Trim
                                            For Each reason As String In cancelReasons
                                                If requestAction.Contains(reason) Then

                                                    If Not listCanceledBorrows.Contains(requestNumber) Then
                                                        listCanceledBorrows.Add(requestNumber)
                                                    End If
                                                End If

                                            Next
                                        End If
                                    Next


                                End If
                            Next
                        Next

                    End If

                Next
            End If
        Next

    End Sub
    ''' <summary>
    ''' Uses the same card traversal as findBorrowCancels, but records lend actions. New-request
    ''' actions and "Recieved" actions are skipped. Any other action is stored with the text of the
    ''' fourth span of latest-action as its date. A number already present keeps its first action
    ''' and date.
    ''' </summary>
    Public Sub findLendUpdates(ByVal searchResultsPageDoc As HtmlDocument)

        Dim divTags As HtmlElementCollection = searchResultsPageDoc.GetElementsByTagName("div")
        Dim requestNumber As String = "blank"
        Dim requestAction As String = "blank"
        Dim requestDate As String = "blank"
        For Each headTag As HtmlElement In divTags
            If headTag.GetAttribute("className") = "results" Then
                For Each elnt As HtmlElement In headTag.All
                    If elnt.GetAttribute("className") = "card" Then
                        For Each el As HtmlElement In elnt.All
                            Dim nested_divs As HtmlElementCollection = el.GetElementsByTagName("div")

                            For Each nestedDiv As HtmlElement In nested_divs
                                If nestedDiv.GetAttribute("className") = "card-header" Then
                                    Dim nested_spans As HtmlElementCollection = nestedDiv.GetElementsByTagName("span")

                                    For Each nestedspan As HtmlElement In nested_spans
                                        If nestedspan.GetAttribute("className") = "request-pk" Then
                                            requestNumber = nestedspan.InnerText.Trim
                                        End If
                                    Next


                                End If
                                If nestedDiv.GetAttribute("className") = "card-body" Then

                                    Dim kids As HtmlElementCollection = nestedDiv.Children
                                    For Each kid As HtmlElement In kids
                                        If String.IsNullOrWhiteSpace(requestNumber) OrElse requestNumber = "blank" Then
                                            requestNumber = nestedDiv.Parent.Children(0).Children(0).Children(0).Children(0).InnerText
                                        End If
                                        If kid.GetAttribute("className") = "latest-action" Then
                                            requestAction = kid.GetElementsByTagName("span")(1).InnerText.Trim
                                            ' The empty branches mean these two actions record
                                            ' nothing; only other actions reach the date read
                                            ' below.
                                            If requestAction.Trim.Contains("New Docline Request") Then

                                            ElseIf requestAction.Trim.Contains("Recieved") Then
                                            Else
                                                requestDate = kid.GetElementsByTagName("span")(3).InnerText.Trim
                                                ' Both dictionaries are checked and filled together
                                                ' so their keys stay in step; parseLendRecieptDoc
                                                ' reads the date by the same key.
                                                If Not dictLendUpdates.ContainsKey(requestNumber) AndAlso Not dictLendUpdatesDates.ContainsKey(requestNumber) Then
                                                    dictLendUpdates.Add(requestNumber, requestAction)
                                                    dictLendUpdatesDates.Add(requestNumber, requestDate)
                                                End If

                                            End If
                                        End If
                                    Next


                                End If
                            Next
                        Next

                    End If

                Next
            End If
        Next

    End Sub
    ''' <summary>
    ''' Compared against the action text by substring, so a short code also matches inside longer
    ''' text.
    ''' </summary>
    Dim cancelReasons As New List(Of String) From {"BDY", "CAN", "COP", "CST", "EXL", "INC", "LAC", "LIC", "LOS", "NCR", "NOS", "NOT", "NYR", "ORD", "OTH", "POR", "PRO", "USE", "Expired (Past Need By Date)", "EXP", "Not Filled", "Cancelled by Borrower", "Beyond Routing Map"}
    Dim lendUpdateReasons As New List(Of String) From {"BDY", "CAN", "COP", "CST", "EXL", "INC", "LAC", "LIC", "LOS", "NCR", "NOS", "NOT", "NYR", "ORD", "OTH", "POR", "PRO", "USE", "Expired (Past Need By Date)", "EXP", "Not Filled", "Cancelled by Borrower", "Beyond Routing Map"}
    ''' <summary>
    ''' Compared with exact equality in parseLendRecieptDoc, so a reason must match a full "CODE -
    ''' text" entry, including the asterisk that some codes carry. For example, "NOS - Not on Shelf"
    ''' matches and "NOS" alone does not.
    ''' </summary>
    Dim lendUpdateRejectionReasons As New List(Of String) From {"BDY - At Bindery", "CAN* - Cancelled at User Request", "COP* - Lacks Copyright Compliance", "CST* - Cost Exceeds Limit", "EXL - Exceeds Copying Limit", "INC* - Not Found as Cited", "LAC - Lacking", "LIC - License Restriction", "LOS - Lost", "NCR - Non-Circulating", "NOS - Not on Shelf", "NOT - Not Owned (Title)", "NYR - Issue/Volume Not Yet Received", "ORD - On Order", "OTH - Other", "POR - Poor Condition", "PRO - In Process", "USE - In Use"}

    Public currentUrlAction As UrlAction

    Public urlProcessList As New List(Of UrlAction)
    ''' <summary>
    ''' Appends one block to the lend update file: blank lines, a dated header, a column header, and
    ''' the line with the number and status. An empty number or date is logged and nothing is
    ''' written.
    ''' </summary>
    Public Sub writeLendUpdates(ByVal requestNumber As String, ByVal statusString As String, ByVal dateStr As String)

        If String.IsNullOrWhiteSpace(requestNumber) Then
            logErr("request number passed to writeLendUpdates was empty")
            Exit Sub
        End If
        If String.IsNullOrWhiteSpace(dateStr) Then
            logErr("dateStr passed to writeLendUpdates was empty")
            Exit Sub
        End If
        Try
            ' If conversion fails, the failure is logged and dateStr keeps its raw text.
            dateStr = convertDateStringToInternationalMMM(dateStr)
        Catch ex As Exception
            logErr("could not convertDateString(dateStr) in writeLendUpdates; dateStr = " & dateStr)
        End Try

        Using oWriter As New IO.StreamWriter(lendpath & lendupdatefile, True)
            oWriter.WriteLine()
            oWriter.WriteLine()
            oWriter.WriteLine()
            oWriter.WriteLine(" " + "DOCLINE Requests Updated - " + convertDateStringToInternationalMMM(dateStr))
            oWriter.WriteLine()
            oWriter.WriteLine()
            oWriter.WriteLine()
            ' The columns are separated by a space, for example "77 Rejected NOS - Not on Shelf".
            oWriter.WriteLine("Request #" & " " & "Action" & " " & "Method/Reason")
            oWriter.WriteLine(requestNumber & " " & statusString)


        End Using

    End Sub
    ''' <summary>
    ''' Reads the request number from the second table row, then copies every row's text into the
    ''' lend data file with receipt-style spacing. A row whose second cell is the latest-route cell
    ''' can also produce a Rejected or Filled update record. Its date comes from the results-page
    ''' scan when the number was gathered, and otherwise from the last element of the second row.
    ''' </summary>
    Public Sub parseLendRecieptDoc(ByVal doc As HtmlDocument)
        Dim lendUpDate, requestNumber As String
        lendUpDate = "empty"
        requestNumber = "empty"
        Dim tagList As HtmlElementCollection = doc.GetElementsByTagName("tr")
        Dim rowTag As HtmlElement
        Dim validNumber As Boolean = False
        Try


            ' Takes the third element of the second row and strips its label; for example "Request
            ' #12345" gives "12345". Too few rows or elements throw, and the number then stays
            ' "empty".
            requestNumber = tagList(1).All(2).InnerText.Replace("Request #", "").Trim
            validNumber = True
            ' currentRequestNumber is set only when the results-page scan saw a lend update for
            ' this number.
            If dictLendUpdates.ContainsKey(requestNumber) Then
                currentRequestNumber = requestNumber
            End If

        Catch ex As Exception
            validNumber = False
        End Try

        Using oWriter As New IO.StreamWriter(lendpath & lendfile, True)
            For Each rowTag In tagList

                Try
                    Dim tagstr As String = rowTag.InnerText
                    Try
                        ' AndAlso stops at the first false test, so Children(1) is read only when
                        ' the row has at least two children.
                        If rowTag.CanHaveChildren AndAlso
                                        rowTag.Children.Count > 1 AndAlso
                                        rowTag.Children(1).GetAttribute("className") = "req-latestroute" Then
                            For Each spanTag As HtmlElement In rowTag.Children(1).GetElementsByTagName("span")

                                If spanTag.GetAttribute("className") = "req-latestroute-reason" Then
                                    If spanTag.InnerText.Contains("Reason: ") Then
                                        Dim rejectionReason As String
                                        rejectionReason = spanTag.InnerText.Trim
                                        rejectionReason = rejectionReason.Replace("Reason: ", "")
                                        If dictLendUpdates.ContainsKey(requestNumber) Then
                                            lendUpDate = dictLendUpdatesDates(requestNumber)
                                        Else
                                            ' Used when no gathered date exists; it takes the text
                                            ' of the last element in the second row.
                                            lendUpDate = tagList(1).All(tagList(1).All.Count - 1).InnerText


                                        End If

                                        If lendUpdateRejectionReasons.Contains(rejectionReason) Then

                                            writeLendUpdates(requestNumber, "Rejected " & rejectionReason, lendUpDate)

                                        End If

                                        ' The lowercase test matches any casing, so a reason of
                                        ' "Not Filled" writes the status "Filled Not Filled".
                                        If rejectionReason.ToLower.Contains("filled") Then
                                            writeLendUpdates(requestNumber, "Filled " & rejectionReason, lendUpDate)


                                        End If


                                    End If

                                End If
                            Next
                        End If
                    Catch ex As Exception
                        ' After this message the row still goes on to the formatting below and is
                        ' written.
                        MessageBox.Show(ex.ToString)
                    End Try

                    ' A row with "*" already in recieptsProcessed ends the whole method, and later
                    ' rows are not written. The Using block still closes the writer, so earlier
                    ' rows stay in the file.
                    If tagstr.Contains("*") Then
                        If recieptsProcessed.Contains(tagstr) Then

                            Exit Sub
                        End If

                        ' Only short "*" rows are recorded and get the four blank lines that
                        ' separate one receipt from the next.
                        If tagstr.Trim.Length < 15 Then
                            recieptsProcessed.Add(tagstr)
                            oWriter.WriteLine()
                            oWriter.WriteLine()
                            oWriter.WriteLine()
                            oWriter.WriteLine()
                            ' This message shows when the request number could not be read at the
                            ' top of the method.
                            If Not validNumber Then
                                MessageBox.Show("Error Converting Date In Reciept with Request # " & tagstr & " to a format QuickDoc Is Expecting, Please Verify in QuickDoc this was saved with the correct date")
                            End If
                        End If
                    End If


                    ' Indents address rows: two spaces for delivery, one for institution,
                    ' department, street and location. A row with no children throws on
                    ' Children(0); the outer Catch logs it, and that row is not written.
                    If rowTag.Children(0).GetAttribute("className") = "req-delivery" Then

                        tagstr = tagstr.Insert(0, Space(2))

                    End If
                    If rowTag.Children(0).GetAttribute("className") = "req-institution" Then

                        tagstr = tagstr.Insert(0, Space(1))

                    End If
                    If rowTag.Children(0).GetAttribute("className") = "req-department" Then

                        tagstr = tagstr.Insert(0, Space(1))

                    End If
                    If rowTag.Children(0).GetAttribute("className") = "req-street1" Then

                        tagstr = tagstr.Insert(0, Space(1))
                    End If
                    If rowTag.Children(0).GetAttribute("className") = "req-street2" Then

                        tagstr = tagstr.Insert(0, Space(1))

                    End If
                    If rowTag.Children(0).GetAttribute("className") = "req-location" Then

                        tagstr = tagstr.Insert(0, Space(1))
                    End If


                    If tagstr.Contains("Citation") Then

                        ' Adds a colon straight after the first "Citation"; IndexOf plus the
                        ' word's 8 letters gives that spot, so "Citation Foo" becomes "Citation:
                        ' Foo".
                        tagstr = tagstr.Insert(tagstr.IndexOf("Citation") + 8, ":")

                    End If
                    If tagstr.Contains("DOCLINE:") OrElse rowTag.Children(0).GetAttribute("className") = "text-center bold req-special" Then

                        oWriter.WriteLine()
                        If tagstr.Contains("Rush") Then
                            tagstr = tagstr.Replace("Rush", "RUSH")

                        End If
                        If tagstr.Contains("Urgent Patient Care") Then
                            tagstr = tagstr.Replace("Urgent Patient Care", "RUSH")

                        End If


                        If tagstr.Contains(Space(1)) Then

                            ' Every single space becomes three, so "A B" becomes "A   B"; the next
                            ' step turns one tripled phrase back to single spacing.
                            tagstr = tagstr.Replace(" ", Space(3))


                        End If
                        If tagstr.Contains("EFTS" & Space(3) & "Participant") Then

                            tagstr = tagstr.Replace("EFTS   Participant", "EFTS Participant")


                        End If

                        ' The four-space indent is added after the tripling, so the indent itself
                        ' is not tripled.
                        tagstr = tagstr.Insert(0, Space(4))


                    End If


                    If tagstr.Contains("Request #") Then

                        ' Joins the request-number row onto one line, with two spaces where the
                        ' line break was and three trailing spaces.
                        tagstr = tagstr.Replace(vbCrLf, Space(2))
                        tagstr += Space(3)


                    End If

                    oWriter.WriteLine(tagstr)

                Catch ex As Exception
                    logErr("[parseLendRecieptDoc]" & ex.ToString)

                End Try
            Next

        End Using
    End Sub

    ''' <summary>
    ''' Reads the date and number from the second row. If the number is in listCanceledBorrows, a
    ''' cancel record is written before any receipt text. Each row is then reformatted into the
    ''' borrow data file. Latest-route, action and reason rows are left out, and a routing line is
    ''' added for library rows.
    ''' </summary>
    Public Sub parseBorrowRecieptDoc(ByVal doc As HtmlDocument)
        Dim cancelUpDate, requestNumber As String
        cancelUpDate = "empty"
        requestNumber = "empty"
        Dim tagList As HtmlElementCollection = doc.GetElementsByTagName("tr")
        Dim rowTag As HtmlElement
        Dim validNumber As Boolean = False
        Try
            ' The last element of the second row holds the date text used for the cancel record.
            cancelUpDate = tagList(1).All(tagList(1).All.Count - 1).InnerText
            requestNumber = tagList(1).All(2).InnerText.Replace("Request #", "").Trim
            validNumber = True
            If listCanceledBorrows.Contains(requestNumber) Then
                currentRequestDate = cancelUpDate
                currentRequestNumber = requestNumber
                writeBorrowCancels(requestNumber, cancelUpDate)
            End If
        Catch ex As Exception
            validNumber = False
        End Try

        Using oWriter As New IO.StreamWriter(gstrBorrowFolder & borrowfile, True)
            ' The upper bound equals Count, one past the last index, so the final pass reaches the
            ' guard below. That guard ends the method, and the Using block closes the writer.
            For i As Integer = 0 To tagList.Count


                Try

                    If i >= tagList.Count Then
                        Exit Sub
                    Else
                        rowTag = tagList(i)
                    End If

                    Dim tagstr As String = rowTag.InnerText

                    ' Same receipt-separator and repeat check as in the lend parser, except that a
                    ' failed number read is logged instead of shown.
                    If tagstr.Contains("*") Then

                        If recieptsProcessed.Contains(tagstr) Then

                            Exit Sub
                        End If

                        If tagstr.Trim.Length < 15 Then
                            recieptsProcessed.Add(tagstr)
                            oWriter.WriteLine()
                            oWriter.WriteLine()
                            oWriter.WriteLine()
                            oWriter.WriteLine()
                            If Not validNumber Then
                                logErr("Error Converting Date In Reciept with Request # " & tagstr & " to format QuickDoc Is Expecting, Please Verify in QuickDoc this was saved with the correct date")
                            End If
                        End If
                    End If

                    ' The test ignores case but Replace does not: only an exact upper-case "BORROW
                    ' COPY" becomes three spaces, while a row in other casing loses its line
                    ' breaks and keeps the words.
                    If tagstr.ToUpper.Contains("BORROW COPY") Then
                        tagstr = tagstr.Replace(vbCrLf, "")
                        tagstr = tagstr.Replace("BORROW COPY", Space(3))

                    End If

                    If tagstr.Contains("Citation") Then

                        tagstr = tagstr.Insert(tagstr.IndexOf("Citation") + 8, ":")

                    End If
                    If tagstr.Contains("Library:") AndAlso tagstr.Contains("(") Then

                        ' This takes up to six characters after the last "(", so "(ABCDEF)" gives
                        ' "ABCDEF". A row with no "(" names no library to route to.
                        Dim rRoutingReason As String = Mid(tagstr, tagstr.LastIndexOf("(") + 2, 6)
                        ' The routing line is written before the row's own text, which follows at
                        ' the end of the loop body.
                        oWriter.WriteLine("Routing Reason: Routed to " & rRoutingReason)

                    End If

                    If tagstr.Contains("This material may be protected by copyright law (TITLE 17, U.S. CODE)") Then

                        oWriter.WriteLine()

                    End If
                    If tagstr.Contains("DOCLINE:") Then

                        oWriter.WriteLine()
                        If tagstr.Contains("Rush") Then
                            tagstr = tagstr.Replace("Rush", "RUSH")

                        End If
                        If tagstr.Contains("Urgent Patient Care") Then
                            tagstr = tagstr.Replace("Urgent Patient Care", "RUSH")

                        End If


                        ' Every space in a header row becomes three; unlike the lend parser, no
                        ' phrase is restored and no indent is added.
                        If tagstr.Contains(" ") Then

                            tagstr = tagstr.Replace(" ", Space(3))


                        End If


                    End If

                    ' Flattens cell breaks: the first triple break is removed, the next becomes
                    ' five spaces, and the first double break becomes single. For example, "A"
                    ' CRLF CRLF CRLF "B" CRLF CRLF CRLF "C" becomes "AB     C".
                    If tagstr.Contains(vbCrLf & vbCrLf & vbCrLf) AndAlso Not tagstr.Contains("Latest Route:") Then

                        tagstr = Replace(tagstr, vbCrLf & vbCrLf & vbCrLf, "", 1, 1)
                        tagstr = Replace(tagstr, vbCrLf & vbCrLf & vbCrLf, Space(5), 1, 1)
                        tagstr = Replace(tagstr, vbCrLf & vbCrLf, vbCrLf, 1, 1)

                    End If


                    ' Latest-route, action and plain reason rows are dropped from the data file;
                    ' rows with "Routing Reason:" are still written.
                    If Not (tagstr.Contains("Latest Route:") OrElse tagstr.Contains("Action:") OrElse (tagstr.Contains("Reason:") And Not tagstr.Contains("Routing Reason:"))) Then

                        oWriter.Write(tagstr)
                        oWriter.WriteLine()

                    End If

                Catch ex As Exception
                    logErr("[parseBorrowRecieptDoc]" & ex.ToString)

                End Try
            Next

        End Using

    End Sub

    ''' <summary>
    ''' Appends one block to the lend update file for each latest-action element found on a results
    ''' page. Each block holds the action, the date and the request number. It does not use the skip
    ''' rules or the de-duplication of findLendUpdates.
    ''' </summary>
    Public Sub processLendUpdates(ByVal doc As HtmlDocument)

        Dim tagList As HtmlElementCollection = doc.GetElementsByTagName("div")

        ' One writer serves the whole page, so all blocks from this call are appended in page
        ' order.
        Using oWriter As New IO.StreamWriter(lendpath & lendupdatefile, True)


            For Each TagEl As HtmlElement In tagList
                If TagEl.GetAttribute("className") = "results" Then
                    For Each ResultsDivEl As HtmlElement In TagEl.All
                        If ResultsDivEl.GetAttribute("className") = "card" Then
                            For Each CardChildEl As HtmlElement In ResultsDivEl.All
                                If CardChildEl.GetAttribute("className") = "latest-action" Then

                                    ' The action is the second child of the first child, and the
                                    ' date text is the second child of the second child.
                                    Dim lastAction As String = CardChildEl.Children(0).Children(1).InnerText.Trim
                                    Dim dateTimeEl As HtmlElement = CardChildEl.Children(1).Children(1)
                                    ' Everything before the last comma is kept and periods are
                                    ' dropped, so "a.b, c, d" gives "ab, c". Text with no comma
                                    ' gives -1, Substring throws, and nothing in this method
                                    ' catches it.
                                    Dim dateTimeLastCommaIndex As Integer = dateTimeEl.InnerText.LastIndexOf(",")
                                    Dim lendUpDate As String = dateTimeEl.InnerText.Substring(0, dateTimeLastCommaIndex)
                                    lendUpDate = lendUpDate.Replace(".", "")
                                    ' The request number is read by fixed child
                                    ' positions, so any change to the card layout throws here.
                                    Dim docReqNum = ResultsDivEl.Children(0).Children(0).Children(1).Children(0).Children(0).Children(0).Children(0).InnerText
                                    oWriter.WriteLine()
                                    oWriter.WriteLine()
                                    oWriter.WriteLine()
                                    oWriter.WriteLine()
                                    oWriter.WriteLine()
                                    oWriter.WriteLine()
                                    ' Six blank lines come before the header, which joins the
                                    ' action and the converted date.
                                    oWriter.WriteLine(" " + "DOCLINE Requests Updated - " + lastAction + " on " + convertDateStringToInternationalMMM(lendUpDate))
                                    oWriter.WriteLine(docReqNum)
                                End If
                            Next
                        End If
                    Next
                End If
            Next

        End Using
    End Sub

End Class
