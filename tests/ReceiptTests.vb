Public Class ReceiptTests
    Public Sub New()
        Fresh()
    End Sub

    <Fact>
    Public Sub LendingReceiptIsSavedWithItsUpdate()
        Dim wb As New frmWB()
        wb.Show()
        wb.WebBrowser1.Navigate(Url("lending/77/printer_friendly/?request_id_list=77"))
        Dim receipt As String = Data("QDLoan\QDPLData.txt")
        Assert.Contains("Citation: Heart J 2026", receipt)
        Assert.Contains("    DOCLINE:   RUSH", receipt)
        Assert.Contains("  Email", receipt)
        Assert.Contains("Request #77 Dec. 15, 2026   ", receipt)
        Assert.Equal("Receipt Saved For QuickDoc In " & gstrLoanFolder, wb.lblMsg.Text)
        Assert.True(wb.btnImport.Visible)
        Dim update As String = Data("QDLoan\LendUpdt.txt")
        Assert.Contains(" DOCLINE Requests Updated - 15-Dec-2026", update)
        Assert.Contains("77RejectedNOS - Not on Shelf", update)
    End Sub
End Class
