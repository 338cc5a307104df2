''' <summary>
''' Shows the license, registration, MAC address, stored override key and expiration date when the
''' form loads. Saving copies the license text into strLicense and stores the override key in the
''' registry and in gstrOverrideKey. It then opens the portal if either check passes, and otherwise
''' logs the rejection.
''' </summary>
Public Class frmLicense

    Private Sub frmLicense_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        loadInfo()
    End Sub

    Public Sub loadInfo()
        tbxLicense.Text = strLicense
        tbxRegistration.Text = strRegistration
        txbMACaddress.Text = CStr(getMacAddress())
        ' Falls back to an empty box when no key has been saved.
        txbOverrideKey.Text = GetSetting("QuickDOC", "NLM", "OverrideKey", "")
        lblInfo.Text = "Expiration Date: " & strExpDate
    End Sub

    Private Sub tbxRegistration_TextChanged(sender As Object, e As EventArgs) Handles tbxRegistration.TextChanged

    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        strLicense = tbxLicense.Text
        ' The key is persisted before validation, so it is kept even if rejected.
        SaveSetting("QuickDOC", "NLM", "OverrideKey", Me.txbOverrideKey.Text)
        gstrOverrideKey = Me.txbOverrideKey.Text
        ' OrElse skips checkLastWebCall whenever checkBypassExp already returns True.
        If checkBypassExp() OrElse checkLastWebCall() Then
            MessageBox.Show("Override Key ACCEPTED!!!")
            Dim frmPortal As New frmPortal()
            frmPortal.Show()
        Else
            logErr("invalid overrideKey")
        End If
    End Sub
End Class
