''' <summary>
''' The start, the licence screen, the settings screen and the licence rules, with the licence
''' service stand-in that always refuses.
''' </summary>
Public Class StartAndSettingsTests
    Inherits FreshTest

    <Fact>
    Public Sub StartShowsTheLicenceScreenWhenTheLicenceIsRefused()
        Dim app As New Global.QDPortal2.My.MyApplication()
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        ' OnStartup is protected, so it is invoked by reflection; it raises Startup, which runs
        ' MyApplication_Startup.
        GetType(WindowsFormsApplicationBase).GetMethod("OnStartup", flags).Invoke(app, {New StartupEventArgs(New ObjectModel.ReadOnlyCollection(Of String)({}))})
        ' MainForm is read the same way; with empty settings both licence checks fail, so the
        ' licence form replaces the portal.
        Assert.IsType(Of frmLicense)(GetType(WindowsFormsApplicationBase).GetProperty("MainForm", flags).GetValue(app))
    End Sub

    <Fact>
    Public Sub LicenceSaveStoresAMadeUpKeyAndOpensNoPortal()
        Dim licence As New frmLicense()
        licence.Show()
        licence.txbOverrideKey.Text = "made-up key"
        licence.btnSave.PerformClick()
        ' The key is stored exactly as typed, yet no portal opens because the licence checks still
        ' fail.
        Assert.Equal("made-up key", GetSetting("QuickDOC", "NLM", "OverrideKey"))
        Assert.Empty(Application.OpenForms.OfType(Of frmPortal))
    End Sub

    <Fact>
    Public Sub SettingsLoadApplyAndCancel()
        SaveSetting("QuickDOC", "NLM", "LIBID", "MDUNIV")
        SaveSetting("QuickDOC", "NLM", "currentDoclineUrl", "rbl1")
        SaveSetting("QuickDOC", "NLM", "brwCancelData", "No")
        Dim setup As New frmPortalSetup()
        setup.Show()
        ' Loading fills the form from the saved settings: "rbl1" checks RadioButton1 and "No"
        ' clears the borrow cancel box.
        Assert.Equal("MDUNIV", setup.tbxLibId.Text)
        Assert.True(setup.RadioButton1.Checked)
        Assert.False(setup.cbxBorrowCancel.Checked)

        setup.tbxLibId.Text = "NEWLIB"
        setup.tbxDaysNotNeeded.Text = "14 days"
        setup.ddlPatronFilepath.Text = DataFolder & "/QDPPats.txt"
        setup.btnApply.PerformClick()
        ' Apply keeps only the number from the days text.
        Assert.Equal("14", GetSetting("QuickDOC", "NLM", "NNADays"))
        ' The patron file's folder, with its trailing slash, is saved under a different
        ' application name from the other settings.
        Assert.Equal(DataFolder & "/", GetSetting("QDPortal", "Initialization", "Location"))
        ' Apply also reloads the globals.
        Assert.Equal("NEWLIB", gstrLIBID)

        setup.tbxLibId.Text = "CANCELLED"
        setup.btnCancel.PerformClick()
        ' Cancel leaves the saved library id unchanged.
        Assert.Equal("NEWLIB", GetSetting("QuickDOC", "NLM", "LIBID"))
    End Sub

    <Fact>
    Public Sub PickingAPatronFileShowsItsLineCount()
        File.WriteAllLines("QDPPats.txt", {"1 Ann", "2 Bob", "3 Cy"})
        Dim setup As New frmPortalSetup()
        setup.Show()
        setup.ddlPatronFilepath.SelectedItem = "QDPPats.txt"
        ' The three lines written above count as three patrons.
        Assert.StartsWith("3 Patrons in file", setup.lblPatronCount.Text)
    End Sub

    <Fact>
    Public Sub EncryptionRoundTripsAndKeepsNonBase64Text()
        Assert.Equal("plain text", NEEncrypto.AES_Decrypt(NEEncrypto.AES_Encrypt("plain text", "secret"), "secret"))
        ' Text that is not base64 comes back unchanged instead of throwing.
        Assert.Equal("not base64!", NEEncrypto.AES_Decrypt("not base64!", "secret"))
    End Sub

    <Fact>
    Public Sub LicenceRulesRefuseWithoutTheService()
        ' With no stored check time the check fails.
        Assert.False(checkLastWebCall())
        ' A check time eight days back, written in en-US form, still fails.
        strLastRegCheck = DateTime.UtcNow.AddDays(-8).ToString(New Globalization.CultureInfo("en-US"))
        Assert.False(checkLastWebCall())
        gstrOverrideKey = "garbage"
        ' A key that doesn't decrypt to a date yields "No Date Found".
        Assert.Equal("No Date Found", DecryptBypassKey2())
    End Sub
End Class
