Option Explicit On

''' <summary>
''' Licence state lives in per-user VB settings under section "NLM" and is mirrored in the HKLM
''' registry. The getters read the per-user value first and then fall back to the machine paths. The
''' setters write to both.
''' </summary>
Module modRegistration
#Region "Rgistration Variables"
    Private Const registrationKeyPathWrite = "HKEY_LOCAL_MACHINE\SOFTWARE\QuickDOC\Initialization"
    ''' <summary>
    ''' On 64-bit Windows, writes to HKLM\SOFTWARE by a 32-bit process are redirected under
    ''' WOW6432Node, so the getters try this path before the plain one.
    ''' </summary>
    Private Const registrationKeyPathRead64 = "HKEY_LOCAL_MACHINE\SOFTWARE\WOW6432Node\QuickDOC\Initialization"
    Private Const registrationKeyPathRead32 = "HKEY_LOCAL_MACHINE\SOFTWARE\QuickDOC\Initialization"

    Private Const QDPortalRegistrationKeyPath As String = "HKEY_LOCAL_MACHINE\SOFTWARE\qdk"

    Private Const QDPortalLicenceLastCheckKeyPath = "HKEY_CURRENT_USER\SOFTWARE\QuickDOC\Initialization"
#End Region

    ''' <summary>
    ''' PhysicalAddress.ToString gives the hex digits with no separators, for example 12 characters
    ''' for Ethernet. Only the first interface in the list is used, and an interface with no address
    ''' gives an empty string.
    ''' </summary>
    Public Function getMacAddress()
        Return System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces(0).GetPhysicalAddress.ToString
    End Function

    ''' <summary>
    ''' This is the stored MAC that DecryptBypassKey2 uses when the live address is shorter than two
    ''' characters. It is empty when it has never been set.
    ''' </summary>
    Public Property strMacAddress As String
        Get
            strMacAddress = GetSetting("QuickDOC", "NLM", "QD7_MAC_MADDRESS", "")
        End Get
        Set(value As String)
            SaveSetting("QuickDOC", "NLM", "QD7_MAC_MADDRESS", value)
        End Set
    End Property

    ''' <summary>
    ''' Returns the expiry text embedded in the override key when the key's MAC matches this
    ''' machine. Otherwise it returns the sentinel "No Date Found", which checkBypassExp tests for.
    ''' Every failure is logged and mapped to that sentinel.
    ''' </summary>
    Public Function DecryptBypassKey2() As String
        Try
            ' When decryption fails, AES_Decrypt returns the key unchanged. That text normally
            ' lacks the markers, so it takes the Else branch. A Nothing key makes Contains throw,
            ' and the outer catch handles it.
            Dim DecryptedOverRideKey As String = NEEncrypto.AES_Decrypt(gstrOverrideKey, "passrightonthru")
            ' The decrypted text is expected in this order: a prefix, the MAC marker, the MAC, the
            ' date marker, then the expiry text.
            If DecryptedOverRideKey.Contains("__STARTMACADDRESS__") AndAlso DecryptedOverRideKey.Contains("__STARTEXPIRATIONDATE__") Then
                'Original confrimation string that could be changed by someone trying to hack the system
                Dim strStartMac As String = "__STARTMACADDRESS__"
                Dim lnStartMac As Integer = strStartMac.Length
                Dim iStartMac As Integer = DecryptedOverRideKey.IndexOf(strStartMac)
                Dim MacStartIndex As Integer = iStartMac + lnStartMac
                Dim strDate As String = DecryptedOverRideKey.Substring(0, iStartMac)
                Dim strStartDate As String = "__STARTEXPIRATIONDATE__"
                Dim lnStartDate As Integer = strStartDate.Length
                Dim iStartdate As Integer = DecryptedOverRideKey.IndexOf(strStartDate) + lnStartDate
                Dim lnDateToStartOfMac As Integer = DecryptedOverRideKey.IndexOf(strStartDate) - iStartMac
                Dim lnDateToEndOfStr As Integer = DecryptedOverRideKey.Substring(DecryptedOverRideKey.IndexOf(strStartDate)).Length
                ' Worked example: a 1-character prefix, a 12-character MAC and a 10-character
                ' expiry make 65 characters. Then iStartMac is 1, MacStartIndex is 20 and
                ' lnDateToEndOfStr is 33 (the 23-character marker plus 10), so lnToEndOfMac is 65
                ' - 53 = 12, the MAC length. If the markers are reversed the length goes negative,
                ' Substring throws, and the outer catch runs.
                Dim lnToEndOfMac As Integer = DecryptedOverRideKey.Length - (MacStartIndex + lnDateToEndOfStr)
                ' Despite its name, this holds everything after the date marker, which is the
                ' expiry text returned on a match.
                Dim strPcMac As String = DecryptedOverRideKey.Substring(iStartdate)
                Dim strMac As String = DecryptedOverRideKey.Substring(MacStartIndex, lnToEndOfMac)
                Try
                    Dim macAddress As Object
                    ' A live address under two characters falls back to the stored strMacAddress.
                    If getMacAddress.Length < 2 Then
                        logErr("could not find mac address check access to C drive")
                        macAddress = strMacAddress
                    Else
                        macAddress = getMacAddress()
                    End If
                    ' The match must be exact, so the MAC inside the key must use the same hex
                    ' form that getMacAddress produces.
                    If strMac = macAddress Then
                        Return strPcMac
                    End If
                    logErr("Could not find MAC Address from Override Key")
                    Return "No Date Found"
                Catch ex As Exception
                    logErr("getMacAddress() is causing error. gstrOverride key value =" & gstrOverrideKey)
                    Return "No Date Found"
                End Try
            Else
                logErr("Override Key must be uptained from www.license-portal.example/keyOverride. gstrOverride key value =" & gstrOverrideKey)
                Return "No Date Found"
            End If
        Catch ex As Exception
            logErr("Error 23593 DecryptBypassKey2, could not get date from overridekey" & ex.ToString)
            Return "No Date Found"
        End Try
    End Function


    ''' <summary>
    ''' Returns True only when the override key yields an en-US date that has not yet passed. As
    ''' side effects it records the check time and the expiry for later runs.
    ''' </summary>
    Public Function checkBypassExp() As Boolean
        Try
            Dim cultureEDT As System.IFormatProvider = New System.Globalization.CultureInfo("en-US").DateTimeFormat '"ca", "en-US", "en-CA"
            Dim eDate As String = DecryptBypassKey2()
            If eDate.Contains("No Date Found") Then
                GoTo Fail
            ElseIf eDate Is Nothing Then
                GoTo Fail
            End If
            Try
                Dim dtReg As DateTime = Convert.ToDateTime(eDate, cultureEDT)
                Try
                    Dim dtToday As DateTime = DateTime.UtcNow
                    ' ts.Days truncates toward zero. With 12 hours left it gives 0 and passes.
                    ' With 36 hours past it gives -1 and fails. With 12 hours past it also gives
                    ' 0, so the check still passes.
                    Dim ts As System.TimeSpan = dtReg.Subtract(dtToday)
                    If Convert.ToInt32(ts.Days) >= 0 Then
                        ' The check time is stored only when at least a week is left, which lets
                        ' checkLastWebCall skip web calls. With 6 days 23 hours left, Days is 6
                        ' and nothing is stored.
                        If Convert.ToInt32(ts.Days) >= 7 Then
                            strLastRegCheck = dtToday.ToString(cultureEDT)
                        End If
                        ' Any result from 0 to 30 days shows the remaining count to the user.
                        If Convert.ToInt32(ts.Days) <= 30 Then
                            MessageBox.Show("Total Days until License Expires: " & Convert.ToInt32(ts.Days))
                        End If
                        strExpDate = dtReg.ToString(cultureEDT)
                        Return True
                    Else
                        GoTo Fail
                    End If
                Catch ex As Exception
                    logErr("checkBypassExp() converting dtReg to DateTime or Subtracting Date.UtcNow()")
                    GoTo Fail
                End Try
            Catch ex As Exception
                logErr("Invalid Date Format For Expiration Check eDate value = " & eDate)
                GoTo Fail
            End Try
        Catch ex As Exception

        End Try
' Every failure path, including the empty outer catch, ends here and returns False.
Fail:
        Return False
    End Function

    ''' <summary>
    ''' Limits how often the web registration check runs, based on the age of strLastRegCheck. If it
    ''' is missing or cannot be parsed, or is 7 days old or more, checkRegExp runs and its result is
    ''' returned. From 24 hours up to 7 days, checkRegExp runs to refresh the data but True is
    ''' returned regardless. Under 24 hours, True is returned with no call.
    ''' </summary>
    Public Function checkLastWebCall() As Boolean

        Dim cultureEDT As System.IFormatProvider = New System.Globalization.CultureInfo("en-US").DateTimeFormat '"ca", "en-US", "en-CA"
        Dim dtToday As DateTime = DateTime.UtcNow

        Dim dtLastCheck As DateTime
        ' This starting value only shows up in the log, when parsing fails before ts is
        ' reassigned.
        Dim ts As System.TimeSpan = New TimeSpan(1, 2, 0, 0, 0)

        If strLastRegCheck Is Nothing OrElse String.IsNullOrEmpty(strLastRegCheck) Then
            logErr("[checkLastWebCall], could not find last check, now running checkRegExp")
            Return checkRegExp()
        End If
        Try
            dtLastCheck = Convert.ToDateTime(strLastRegCheck, cultureEDT)
            ' Both times are UTC, which matches how the stored value is written. For example, a
            ' check 30 hours ago gives TotalHours 30, so checkRegExp runs and its result is
            ' ignored.
            ts = dtToday.Subtract(dtLastCheck)
            If ts.TotalDays >= 7 Then
                Return checkRegExp()
            ElseIf ts.TotalHours >= 24 Then
                checkRegExp()
                Return True
            Else
                Return True
            End If

        Catch ex As Exception
            logErr("[checkLastWebCall()] strLastRegCheck = " _
                    & strLastRegCheck & "dtLastCheck = " _
                    & dtLastCheck & "ts = " & ts.ToString _
                   & ex.ToString)
            Return checkRegExp()
        End Try
    End Function

    ''' <summary>
    ''' Asks the registration web service for the licence's expiry. The reply is either an en-US
    ''' date or an error text. The result is True while that date is today or later, and False for
    ''' any error reply, expired date or parse failure.
    ''' </summary>
    Public Function checkRegExp() As Boolean
        Dim cultureEDT As System.IFormatProvider = New System.Globalization.CultureInfo("en-US").DateTimeFormat '"ca", "en-US", "en-CA"
        Dim cultureENG As System.IFormatProvider = New System.Globalization.CultureInfo("CA").DateTimeFormat
        Dim reg As String

        Dim dtReg As DateTime
        Dim dtToday As DateTime
        Dim ts As System.TimeSpan
        Try
            Dim client As New RegKey2WebCall.RegistrationSoapClient
            reg = client.CheckRegistration(strLicense, strRegistration)
            logErr("(In Catch(strUserRegKey2 used in webcall))reg=" & reg)
            ' Parsing throws on any error reply, so the catch also runs when the service answered
            ' with text instead of a date.
            dtReg = Convert.ToDateTime(reg, cultureEDT)

        Catch ex As Exception
            Dim client As New RegKey2WebCall.RegistrationSoapClient
            ' Retries with the per-user identifier, the same one strRegistration falls back to
            ' when it cannot use the machine registry. This reply replaces reg.
            reg = client.CheckRegistration(strLicense, strUserRegKey2)
            logErr("[checkRegExp()]This application needs to be Run As Administrator if you have not yet entered a valid LicenseID")
            logErr("[checkRegExp()]could not make web call---------" _
                   & "strLicense=" & strLicense _
                   & "strRegistration= " & strRegistration _
                   & ex.ToString)
            logErr("(In Catch(strUserRegKey2 used in webcall))reg=" & reg)
        End Try
        Try
            ' The tests run in order. The first one ignores case; the later ones need the exact
            ' text. A reg of Nothing throws here and ends in the outer catch with False.
            If reg.ToString.ToLower.Contains("invalid license") Then
                logErr("[checkRegExp()]Invalid License")
                Return False
            ElseIf reg.Contains("Error 78332: License Id required.") Then
                logErr("[checkRegExp()]LicenseID Required, Please Enter in Setup Form")
                Return False
            ElseIf reg.Contains("Error 53242") Then
                logErr("[checkRegExp()]Registration Number does Not match our records. If this Is a New computer, contact QuickDOC Support at support@support-desk.example or 555-0100 to update your registration.")
                Return False
            ElseIf reg.Contains("Error 65322") Then
                logErr(reg & "[checkRegExp()]Invalid license. Please check the license ID number.")
                Return False
            End If
            Try
                ' A reply that matches none of the error texts but is not a date fails here and
                ' returns False.
                dtReg = Convert.ToDateTime(reg, cultureEDT)

                dtToday = DateTime.UtcNow
                ts = dtReg.Subtract(dtToday)
                ' This uses the same truncation as checkBypassExp, so a licence expiring in 12
                ' hours gives Days 0 and is still valid.
                If Convert.ToInt32(ts.Days) >= 0 Then
                    If Convert.ToInt32(ts.Days) <= 30 Then
                        MessageBox.Show("Total Days until License Expires: " & Convert.ToInt32(ts.Days))
                    End If
                    Try
                        ' The test is strictly more than 7 days, unlike the 7-or-more test in
                        ' checkBypassExp, so exactly 7 days left stores nothing here.
                        If Convert.ToInt32(ts.Days) > 7 Then
                            strLastRegCheck = dtToday.ToString(cultureEDT)
                        End If
                    Catch ex As Exception
                        logErr("[checkRegExp()]Could not set strLastRegCheck")
                    End Try

                    Try
                        strExpDate = dtReg.ToString(cultureEDT)
                        Return True
                    Catch ex As Exception
                        logErr("[checkRegExp()]Could not set strExpDate" & ex.ToString)
                        ' A failure to save the expiry does not change the outcome.
                        Return True
                    End Try

                Else
                    logErr("[checkRegExp()]License EXPIRED")
                    Return False
                End If
            Catch ex As Exception
                logErr("[checkRegExp()]Convert reg from web call to datetime to derive timespan---------dtReg=" & dtToday.ToString(cultureEDT) & "dtToday= ts=" & ts.ToString & ex.ToString)
                Return False
            End Try
        Catch ex As Exception
            logErr("[checkRegExp()]could not initiate new Registration Soap Client---------" & ex.ToString)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Holds the UTC time of the last successful check as en-US text, not a count of days. The
    ''' getter returns the first non-blank value from the per-user setting, then the WOW6432Node
    ''' path, then the plain HKLM path. If all are blank it returns Nothing or a blank string, which
    ''' checkLastWebCall treats as never checked.
    ''' </summary>
    Public Property strLastRegCheck As String
        Get
            'User App Settings
            Try
                Dim dateOfBirth As String = GetSetting("QuickDOC", "NLM", "daysFromLastCheck", "")
                If dateOfBirth Is Nothing OrElse String.IsNullOrWhiteSpace(dateOfBirth) Then
                    Try
                        dateOfBirth = CStr(My.Computer.Registry.GetValue(registrationKeyPathRead64, "daysFromLastCheck", Nothing))
                    Catch ex As Exception
                        logErr("[strLastRegCheck]" & ex.ToString)
                    End Try
                    If dateOfBirth Is Nothing OrElse String.IsNullOrWhiteSpace(dateOfBirth) Then

                        Try
                            dateOfBirth = CStr(My.Computer.Registry.GetValue(registrationKeyPathRead32, "daysFromLastCheck", Nothing))
                        Catch ex As Exception
                            logErr("[strLastRegCheck]" & ex.ToString)
                        End Try
                        If dateOfBirth Is Nothing OrElse String.IsNullOrWhiteSpace(dateOfBirth) Then
                            logErr("[strLastRegCheck] could not find last check, returning defualt")
                            Return dateOfBirth
                        Else
                            Return dateOfBirth
                        End If
                    Else
                        Return dateOfBirth
                    End If
                Else
                    Return dateOfBirth
                End If
            Catch ex As Exception
                logErr("[strLastRegCheck] could not find expiration date, returning defualt")
            End Try
            Return Nothing
        End Get
        Set(ByVal value As String)
            ' Blank values are ignored, so an empty value never erases the stored time.
            If value Is Nothing OrElse String.IsNullOrWhiteSpace(value) Then
                logErr("[strLicense] value entered was nothing, we are not going to overwrite current value")
            Else
                Try
                    SaveSetting("QuickDOC", "NLM", "daysFromLastCheck", value)
                    ' Writing to HKLM usually needs administrator rights. When the write throws,
                    ' the catch saves the value per-user again, so the per-user copy still holds
                    ' it.
                    My.Computer.Registry.SetValue(registrationKeyPathWrite, "daysFromLastCheck", value)
                    My.Computer.Registry.LocalMachine.Close()
                Catch ex As Exception
                    SaveSetting("QuickDOC", "NLM", "daysFromLastCheck", value)
                End Try
            End If
        End Set
    End Property

    Public Property strLicense As String
        Get
            ' The licence ID is looked up in the same order as the other values. A registry error
            ' is logged and leaves whatever the per-user read returned.
            Dim license As String = GetSetting("QuickDOC", "NLM", "LicenseID", "")
            If license Is Nothing OrElse String.IsNullOrWhiteSpace(license) Then
                Try
                    license = CStr(My.Computer.Registry.GetValue(registrationKeyPathRead64, "LicenseID", Nothing))
                    If license Is Nothing OrElse String.IsNullOrWhiteSpace(license) Then
                        license = CStr(My.Computer.Registry.GetValue(registrationKeyPathRead32, "LicenseID", Nothing))
                    End If
                Catch ex As Exception
                    logErr("[strLicense] could not find license in userAppSettings, checking localMachine caused error" & ex.ToString)
                End Try
            End If
            Return license
        End Get
        Set(ByVal value As String)
            If value Is Nothing OrElse String.IsNullOrWhiteSpace(value) Then
                logErr("[strLicense] value entered was nothing, we are not going to overwrite current value")
            Else
                Try
                    SaveSetting("QuickDOC", "NLM", "LicenseID", value)
                    ' registrationKeyPathRead32 names the same key as registrationKeyPathWrite.
                    My.Computer.Registry.SetValue(registrationKeyPathRead32, "LicenseID", value)
                    My.Computer.Registry.LocalMachine.Close()
                Catch ex As Exception
                    logErr("[strLicense] Error in modRegistration------------" & ex.ToString)
                    SaveSetting("QuickDOC", "NLM", "LicenseID", value)
                End Try
            End If

        End Set
    End Property
    ''' <summary>
    ''' Stored per-user only, and Nothing when never set. It serves as the identifier when the
    ''' machine registry cannot be used.
    ''' </summary>
    Public Property strUserRegKey2 As String
        Get
            Return GetSetting("QuickDOC", "NLM", "userRegKey2", Nothing)
        End Get
        Set(ByVal value As String)
            SaveSetting("QuickDOC", "NLM", "userRegKey2", value)
        End Set
    End Property
    ''' <summary>
    ''' Gives a stable machine identifier for the web call. It is the stored RegKey2 from HKLM, or a
    ''' new GUID written there on first use so that later calls return the same value.
    ''' </summary>
    Public ReadOnly Property strRegistration As String
        Get
            'Also checking for software installed for all users
            Try
                Dim regKey2 As String = My.Computer.Registry.GetValue(registrationKeyPathRead64, "RegKey2", Nothing).ToString
                If regKey2 Is Nothing OrElse String.IsNullOrEmpty(regKey2) Then
                    regKey2 = My.Computer.Registry.GetValue(registrationKeyPathRead32, "RegKey2", Nothing).ToString
                    If regKey2 Is Nothing OrElse String.IsNullOrEmpty(regKey2) Then
                        regKey2 = Guid.NewGuid.ToString
                        Microsoft.Win32.Registry.SetValue(registrationKeyPathWrite, "RegKey2", regKey2)
                        Microsoft.Win32.Registry.LocalMachine.Close()
                        Return regKey2
                    Else
                        Microsoft.Win32.Registry.LocalMachine.Close()
                        Return regKey2
                    End If
                Else
                    Microsoft.Win32.Registry.LocalMachine.Close()
                    Return regKey2
                End If

            Catch ex As Exception
                ' Any exception while reading or writing HKLM switches to the per-user identifier,
                ' which is created and saved once and then reused. Each Windows user therefore
                ' gets an identifier of their own.
                logErr("[strRegistration]could not access local machine registry for webcall RegKey, now saving to user settings, this will not work for other users")
                Dim regKey2 As String = strUserRegKey2
                If regKey2 Is Nothing OrElse String.IsNullOrEmpty(regKey2) Then 'checks for null or nothing
                    regKey2 = Guid.NewGuid.ToString
                    strUserRegKey2 = regKey2
                    Return regKey2
                Else
                    Return regKey2
                End If
            End Try
        End Get

    End Property
    ''' <summary>
    ''' Holds the expiry text written after a successful check and reads it in the same order as
    ''' strLastRegCheck. On an unexpected exception only the per-user value is returned.
    ''' </summary>
    Public Property strExpDate As String
        Get
            'User App Settings
            Try
                Dim dateOfBirth As String = GetSetting("QuickDOC", "NLM", "expDate", "")
                If dateOfBirth Is Nothing OrElse String.IsNullOrWhiteSpace(dateOfBirth) Then
                    Try
                        dateOfBirth = CStr(My.Computer.Registry.GetValue(registrationKeyPathRead64, "expDate", Nothing))
                    Catch ex As Exception
                        logErr("[strExpDate]" & ex.ToString)
                    End Try
                    If dateOfBirth Is Nothing OrElse String.IsNullOrWhiteSpace(dateOfBirth) Then

                        Try
                            dateOfBirth = CStr(My.Computer.Registry.GetValue(registrationKeyPathRead32, "expDate", Nothing))
                        Catch ex As Exception
                            logErr("[strExpDate]" & ex.ToString)
                        End Try
                        If dateOfBirth Is Nothing OrElse String.IsNullOrWhiteSpace(dateOfBirth) Then
                            logErr("[strExpDate] could not find expiration date, returning defualt")
                            Return dateOfBirth
                        Else
                            Return dateOfBirth
                        End If
                    Else
                        Return dateOfBirth
                    End If
                Else
                    Return dateOfBirth
                End If
            Catch ex As Exception
                logErr("[strExpDate] could not find expiration date, returning defualt")
                Dim cultureEDT As System.Globalization.CultureInfo = New System.Globalization.CultureInfo("en-US") '"ca", "en-US", "en-CA"
                Return GetSetting("QuickDOC", "NLM", "expDate", "")
            End Try
        End Get
        Set(ByVal value As String)
            ' Blank values are ignored, so an empty value never erases the stored expiry.
            If value Is Nothing OrElse String.IsNullOrWhiteSpace(value) Then
                logErr("[strExpDate] value trying to Set is nothing, not overwriting exisiting value")
            Else
                Try
                    SaveSetting("QuickDOC", "NLM", "expDate", value)
                    My.Computer.Registry.SetValue(registrationKeyPathWrite, "expDate", value)
                    My.Computer.Registry.LocalMachine.Close()

                Catch ex As Exception
                    logErr("[modRegistration expDate]could not save expdate to local machine saving to User AppSettings" & ex.ToString)
                    SaveSetting("QuickDOC", "NLM", "expDate", value)

                End Try
            End If
        End Set
    End Property


    ''' <summary>
    ''' Gets the serial number of the drive holding the application folder through the late-bound
    ''' Scripting.FileSystemObject COM object and returns it as hex text. A serial of 305419896
    ''' gives "12345678". A drive that is not ready gives -1 as a Long, which Hex renders as sixteen
    ''' F characters.
    ''' </summary>
    Function GetDriveSerialNumber() As String
        Dim GetDriveSerialNumberResult As String
        Dim FSO As Object, Drv As Object, SerialNumber As Long
        FSO = CreateObject("Scripting.FileSystemObject")
        Drv = FSO.GetDrive(FSO.GetDriveName(System.AppDomain.CurrentDomain.BaseDirectory))
        If Drv.IsReady Then SerialNumber = Drv.SerialNumber Else SerialNumber = -1
        Drv = Nothing : FSO = Nothing
        GetDriveSerialNumberResult = Hex(SerialNumber)
        Return GetDriveSerialNumberResult
    End Function

End Module
