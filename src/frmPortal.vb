''' <summary>
''' Runs the portal's two buttons. One opens a new browser form at the DOCLINE address picked in the
''' settings screen. The other opens the settings screen.
''' </summary>
Public Class frmPortal

    ''' <summary>
    ''' Opens DOCLINE at the address chosen in the settings screen.
    ''' </summary>
    Private Sub btnDocline_Click(sender As Object, e As EventArgs) Handles btnDocline.Click
        Dim wb As New frmWB
        wb.Show()
        ' Only the stored value "rbl1" picks the first address. When the setting is missing it
        ' defaults to "rbl2", so a fresh setup opens the second address.
        If GetSetting("QuickDOC", "NLM", "currentDoclineUrl", "rbl2") = "rbl1" Then
            wb.WebBrowser1.Navigate(GetSetting("QuickDOC", "NLM", "DOCLINE_HTTP", "https://docline.gov/"))
        Else
            wb.WebBrowser1.Navigate(GetSetting("QuickDOC", "NLM", "DOCLINE6_HTTP", "https://docline.docline.gov/"))
        End If
    End Sub

    Private Sub btnSetup_Click(sender As Object, e As EventArgs) Handles btnSetup.Click
        Dim setup As New frmPortalSetup
        setup.Show()
    End Sub
End Class
