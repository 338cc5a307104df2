' Loads the application's registry settings into the setup form, lets the user edit them, and
' writes them back when the user applies or finishes. loadSettings runs on form load and first
' fills the patron file dropdown through getVirtualPatrons, so the saved patron path can then be
' shown among the listed candidates. saveSettings copies the controls back with SaveSetting,
' updates strLicense and then calls getString. Three checkboxes do not wait for Apply: their
' CheckedChanged handlers write their Yes/No values immediately.
#Region "Settings And Registration Form"


Public Class frmPortalSetup
    Dim strSearchText As String
    Dim strUserID As String
    Dim strPassword As String
    Dim strLIBID As String
    Dim strNNADays As String
    Dim strDOCLINEAddr As String
    Dim blnInitializing As Boolean

    Private Sub cbxNumberOnly_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbxNumberOnly.CheckedChanged

    End Sub

    Private Sub frmPortalSetup_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Call loadSettings()
    End Sub
    'Patron directory path User save entries
    Private Function getVirtualPatrons() As String
        Try
            getVirtualPatrons = "QDPPats.txt"
            ddlPatronFilepath.Items.Add(getVirtualPatrons) 'Add defaults
            ddlPatronFilepath.Items.Add(Application.StartupPath & "\" + getVirtualPatrons) 'Add defaults
            Dim usersdir As String
            Dim CompanyData As String = "\AppData\Local\VirtualStore\Program Files (x86)\QDPortal\QDPPats.txt"   'this path is a tricky one because windows could be using one of two versions of the company's data path so just assume that we are looking for this file that we previously wrote
            ' VirtualStore is where Windows redirects writes to Program Files made by non-elevated
            ' processes, so the same file may sit under any user's profile. Listing the user
            ' folders can throw, for example on access denial. Entries already added then stay in
            ' the list and the message below is shown.
            For Each usersdir In System.IO.Directory.GetDirectories("C:\Users\") 'step thru each users dir.
                If (System.IO.File.Exists(usersdir & CompanyData)) Then
                    getVirtualPatrons = usersdir & CompanyData
                    ddlPatronFilepath.Items.Add(getVirtualPatrons) 'Add to display and control increases for patron file
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("Error with Cdrive 98670")
        End Try
    End Function
    Public Sub loadSettings()
        'Patron directory path
        If (String.IsNullOrWhiteSpace(txbMacAddress.Text)) Then ' not initialized
            Try
                txbMacAddress.Text = getMacAddress()
            Catch ex As Exception

            End Try
        End If

        Try
            getVirtualPatrons()

        Catch ex As Exception
            MessageBox.Show("Error 951357")
        End Try


        ' Each setting is read in its own Try, so one failing read or control assignment is logged
        ' and the remaining settings still load. GetSetting returns the supplied default, or an
        ' empty string when none is given, if the key is missing.
        Try
            ' Only the exact string "True" checks the box. saveSettings stores the Boolean, which
            ' converts to "True" or "False".
            If GetSetting("QuickDOC", "NLM", "SendPatronNumberOnly", "False") = "True" Then
                cbxNumberOnly.Checked = True
            End If
        Catch ex As Exception
            cbxNumberOnly.Checked = False
            logErr("frmPortalSetup loadSettings() cbxNumberOnly" & ex.ToString)
        End Try

        Try
            'NEW DOCLINE Connection Info
            tbxUserId.Text = "NOT REQUIRED FOR DOCLINE 6.X"
            tbxPassword.Text = "NOT REQUIRED FOR DOCLINE 6.X"

        Catch ex As Exception
            logErr("frmPortalSetup loadSettings()  tbxUserId.Text tbxPassword" & ex.ToString)
        End Try
        Try

            'respective libID 
            tbxLibId.Text = GetSetting("QuickDOC", "NLM", "LIBID")

        Catch ex As Exception
            logErr("frmPortalSetup loadSettings() tbxLibId" & ex.ToString)
        End Try
        Try
            tbxDaysNotNeeded.Text = GetSetting("QuickDOC", "NLM", "NNADays")

        Catch ex As Exception
            logErr("frmPortalSetup loadSettings() tbxDaysNotNeeded" & ex.ToString)
        End Try
        Try
            tbxDoclineUrl.Text = GetSetting("QuickDOC", "NLM", "DOCLINE_HTTP", "https://docline.gov/")

        Catch ex As Exception
            logErr("frmPortalSetup loadSettings() tbxDocline6Url" & ex.ToString)
        End Try
        Try
            tbxNewDoclineUrl.Text = GetSetting("QuickDOC", "NLM", "DOCLINE6_HTTP", "https://docline.docline.gov/")

        Catch ex As Exception
            logErr("frmPortalSetup loadSettings() tbxDocline6Url" & ex.ToString)
        End Try


        Try

            tbxRoutingPrefix.Text = GetSetting("QuickDOC", "NLM", "DefaultRP")

        Catch ex As Exception
            logErr("frmPortalSetup loadSettings() cbxNumberOnly" & ex.ToString)
        End Try
        'Patron directory path User save entries
        Try
            ' getVirtualPatrons has already filled the list, so a saved path that matches a
            ' candidate appears as one of the list entries. A path not in the list is still shown
            ' as free text.
            ddlPatronFilepath.Text = GetSetting("QuickDOC", "NLM", "QDPPatFilepath")
        Catch ex As Exception
            logErr("frmPortalSetup loadSettings() ddlPatronFilepath" & ex.ToString)
        End Try

        Try
            txbOverride.Text = GetSetting("QuickDOC", "NLM", "OverrideKey")
        Catch ex As Exception
            logErr("frmPortalSetup loadSettings() txbOverride" & ex.ToString)
        End Try

        Try
            txbMacAddress.Text = GetSetting("QuickDOC", "NLM", "MacAddress")
        Catch ex As Exception
            logErr("frmPortalSetup loadSettings() txbMacAddress" & ex.ToString)
        End Try

        Try
            tbxExpirationDate.Text = GetSetting("QuickDOC", "NLM", "expDate")
        Catch ex As Exception
            logErr("frmPortalSetup getSettings() expDate" & ex.ToString)
        End Try

        Try
            txbLicense.Text = strLicense
        Catch ex As Exception
            MessageBox.Show("License Key Not Found")
            logErr("frmPortalSetup getSettings() strLicense" & ex.ToString)
        End Try

        Try
            txbRegKey.Text = strRegistration
        Catch ex As Exception
            logErr("frmPortalSetup getSettings() strRegistration" & ex.ToString)
        End Try

        Try

            ' A missing key defaults to "rbl2", so RadioButton2 is selected unless "rbl1" was
            ' saved explicitly.
            If GetSetting("QuickDOC", "NLM", "currentDoclineUrl", "rbl2") = "rbl1" Then
                RadioButton1.Checked = True
            Else
                RadioButton2.Checked = True
            End If

        Catch ex As Exception
            logErr("frmPortalSetup getSettings() auto setting radio button list" & ex.ToString)
        End Try

        Try
            ' Setting Checked here raises CheckedChanged when the value actually changes, and that
            ' handler immediately writes the same Yes/No back to the registry. Only the exact
            ' value "No" unchecks the box, so a missing or unexpected value leaves it checked.
            If GetSetting("QuickDOC", "NLM", "autoUpdateLends", "Yes") = "No" Then ' Default is yes because normally only want this on
                cbxAutoUpdateLend.Checked = False
            Else
                cbxAutoUpdateLend.Checked = True
            End If

        Catch ex As Exception
            logErr("frmPortalSetup getSettings() cbxAutoUpdateLend" & ex.ToString)
        End Try

        Try
            If GetSetting("QuickDOC", "NLM", "brwCancelData", "Yes") = "No" Then
                cbxBorrowCancel.Checked = False
            Else
                cbxBorrowCancel.Checked = True
            End If

        Catch ex As Exception
            logErr("frmPortalSetup getSettings() brwCancelData" & ex.ToString)
        End Try

        Try
            If GetSetting("QuickDOC", "NLM", "importNewDocReqAsRecieved", "Yes") = "No" Then
                cbxImportNewDocReqAsRecieved.Checked = False
            Else
                cbxImportNewDocReqAsRecieved.Checked = True
            End If

        Catch ex As Exception
            logErr("frmPortalSetup getSettings() brwCancelData" & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the form's controls back to the registry, each in its own Try, so a failing key is
    ''' logged and the rest are still saved. It ends by updating strLicense and calling getString.
    ''' </summary>
    Public Sub saveSettings()
        Try
            ' SaveSetting takes a string, so the Boolean is converted implicitly to "True" or
            ' "False". If that fails, the explicit ToString retry writes the same text.
            SaveSetting("QuickDOC", "NLM", "SendPatronNumberOnly", cbxNumberOnly.Checked)
        Catch ex As Exception
            Try
                SaveSetting("QuickDOC", "NLM", "SendPatronNumberOnly", cbxNumberOnly.Checked.ToString)
            Catch ex2 As Exception
                logErr("frmPortalSetup getSettings() SendPatronNumberOnly" & ex2.ToString)
            End Try
            logErr("frmPortalSetup getSettings() SendPatronNumberOnly" & ex.ToString)
        End Try
        Try
            ' Val reads the leading numeric part of the text, and CInt then rounds it. For
            ' example, "30 days" stores 30, "abc" stores 0, and "2.6" stores 3. Text too large for
            ' an Integer makes CInt throw, and the error is logged with nothing saved.
            SaveSetting("QuickDOC", "NLM", "NNADays", CInt(Val(tbxDaysNotNeeded.Text)))
        Catch ex As Exception
            logErr("frmPortalSetup getSettings() " & ex.ToString)
        End Try

        'Respective LibID 
        Try
            SaveSetting("QuickDOC", "NLM", "LIBID", tbxLibId.Text)
        Catch ex As Exception
            logErr("frmPortalSetup getSettings() tbxLibId.Text " & ex.ToString)
        End Try
        Try
            SaveSetting("QuickDOC", "NLM", "OverrideKey", txbOverride.Text)
        Catch ex As Exception
            logErr("frmPortalSetup getSettings() txbOverride.Text" & ex.ToString)
        End Try
        Try
            ' The Location key holds a folder rather than a file. A bare file name maps to the
            ' executable's folder. Any other entry has every occurrence of the file name removed,
            ' so "D:\Shared\QDPPats.txt" becomes "D:\Shared\" with the trailing backslash kept.
            If (ddlPatronFilepath.Text = "QDPPats.txt") Then '
                SaveSetting("QDPortal", "Initialization", "Location", Application.StartupPath)
            Else
                SaveSetting("QDPortal", "Initialization", "Location", ddlPatronFilepath.Text.Replace("QDPPats.txt", ""))
            End If
        Catch ex As Exception
            logErr("frmPortalSetup getSettings() Location" & ex.ToString)
        End Try

        'Text File Path
        Try
            SaveSetting("QuickDOC", "NLM", "QDPPatFilepath", ddlPatronFilepath.Text)
        Catch ex As Exception
            logErr("frmPortalSetup getSettings() QDPPatFilepath" & ex.ToString)
        End Try
        Try
            SaveSetting("QuickDOC", "NLM", "SendPatronNumberOnly", cbxNumberOnly.Checked)
        Catch ex As Exception
            logErr("frmPortalSetup getSettings() SendPatronNumberOnly" & ex.ToString)
        End Try
        Try
            SaveSetting("QuickDOC", "NLM", "DefaultRP", tbxRoutingPrefix.Text)
        Catch ex As Exception
            logErr("frmPortalSetup getSettings() DefaultRP" & ex.ToString)
        End Try
        Try
            ' The address is saved only when the box is blank, and then as a freshly computed
            ' value. A non-blank box is never written to the MacAddress key here.
            If (String.IsNullOrWhiteSpace(txbMacAddress.Text)) Then ' not initialized
                SaveSetting("QuickDOC", "NLM", "MacAddress", getMacAddress)
            End If
        Catch ex As Exception
            logErr("SaveSetting(QuickDOC, NLM, MacAddress, getMacAddress())" & ex.ToString)
        End Try

        Try
            SaveSetting("QuickDOC", "NLM", "DOCLINE_HTTP", tbxDoclineUrl.Text)
        Catch ex As Exception
            logErr("frmPortalSetup getSettings() DOCLINE_HTTP tbxDoclineUrl" & ex.ToString)
        End Try

        Try
            SaveSetting("QuickDOC", "NLM", "DOCLINE6_HTTP", tbxNewDoclineUrl.Text)
        Catch ex As Exception
            logErr("frmPortalSetup getSettings() DOCLINE6_HTTP tbxNewDoclineUrl" & ex.ToString)
        End Try

        Try
            If RadioButton1.Checked = True Then
                SaveSetting("QuickDOC", "NLM", "currentDoclineUrl", "rbl1")
            Else
                SaveSetting("QuickDOC", "NLM", "currentDoclineUrl", "rbl2")
            End If

        Catch ex As Exception
            logErr("frmPortalSetup getSettings() radio button list" & ex.ToString)
        End Try

        Try
            ' strLicense is updated before getString runs, so getString sees the license text just
            ' entered.
            strLicense = txbLicense.Text
        Catch ex As Exception
            logErr("frmPortalSetup getSettings() strLicense" & ex.ToString)
        End Try

        Call getString()
    End Sub


    ''' <summary>
    ''' Saves and then closes. Errors inside saveSettings are logged, so the form closes even when
    ''' some keys failed to save.
    ''' </summary>
    Private Sub btnFinished_Click(sender As System.Object, e As System.EventArgs) Handles btnFinished.Click
        Call saveSettings()

        Me.Close()

    End Sub

    ''' <summary>
    ''' Saves without closing, so the user can keep editing after applying.
    ''' </summary>
    Private Sub btnApply_Click(sender As System.Object, e As System.EventArgs) Handles btnApply.Click
        Call saveSettings()

    End Sub

    ''' <summary>
    ''' Closes without calling saveSettings. The three checkbox settings were already written when
    ''' they were toggled, so Cancel does not undo those.
    ''' </summary>
    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click

        Me.Close()
    End Sub

    Private Sub btnLicense_Click(sender As System.Object, e As System.EventArgs) Handles btnLicense.Click
        Dim newFrm As frmLicense
        newFrm = New frmLicense
        newFrm.Show()
    End Sub
    'Setting Patron file list
    Private Sub ddlPatronFilepath_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ddlPatronFilepath.SelectedIndexChanged

        ' Counts every line of the selected file, blank lines included, as one patron. For
        ' example, a 120-line file shows "120 Patrons in file...". A path that does not exist
        ' leaves the label empty, and a read failure shows the could-not-find message instead.
        Dim currentPath As String = ddlPatronFilepath.Text
        lblPatronCount.Text = ""
        If (System.IO.File.Exists(currentPath)) Then
            Try
                lblPatronCount.Text = System.IO.File.ReadAllLines(currentPath).Count & " Patrons in file(click Apply/Ok and re-open the application to see new list while making a borrow request)"
            Catch ex As Exception
                lblPatronCount.Text = "could not find patrons on the specified file path"

            End Try
        End If

    End Sub

    ''' <summary>
    ''' Saves the choice the moment the box changes, independent of Apply or Cancel, as "Yes" or
    ''' "No". loadSettings treats only "No" as unchecked.
    ''' </summary>
    Private Sub cbxAutoUpdateLend_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbxAutoUpdateLend.CheckedChanged
        ' save to user app settings
        Try
            If cbxAutoUpdateLend.Checked Then
                SaveSetting("QuickDOC", "NLM", "autoUpdateLends", "Yes")
            Else
                SaveSetting("QuickDOC", "NLM", "autoUpdateLends", "No")
            End If

        Catch ex As Exception
            logErr("frmSetup could not save auto update lend choice to User App Settings" & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same immediate Yes/No save as the auto-update box, under the brwCancelData key that
    ''' loadSettings reads.
    ''' </summary>
    Private Sub cbxBorrowCancel_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbxBorrowCancel.CheckedChanged
        ' save to user app settings
        Try
            If cbxBorrowCancel.Checked Then
                SaveSetting("QuickDOC", "NLM", "brwCancelData", "Yes")
            Else
                SaveSetting("QuickDOC", "NLM", "brwCancelData", "No")
            End If

        Catch ex As Exception
            logErr("frmSetup could not save auto borrow cancel choice to User App Settings" & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same immediate Yes/No save, under the importNewDocReqAsRecieved key that
    ''' loadSettings reads with a default of "Yes".
    ''' </summary>
    Private Sub cbxImportNewDocReqAsRecieved_CheckedChanged(sender As Object, e As EventArgs) Handles cbxImportNewDocReqAsRecieved.CheckedChanged
        ' save to user app settings
        Try
            If cbxImportNewDocReqAsRecieved.Checked Then
                SaveSetting("QuickDOC", "NLM", "importNewDocReqAsRecieved", "Yes")
            Else
                SaveSetting("QuickDOC", "NLM", "importNewDocReqAsRecieved", "No")
            End If

        Catch ex As Exception
            logErr("frmSetup could not importNewDocReqAsRecieved choice to User App Settings" & ex.ToString)
        End Try
    End Sub
End Class

#End Region
