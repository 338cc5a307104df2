''' <summary>
''' Globals, the error log and the text helpers shared by the forms and ParseReciept.
''' </summary>
Module modGlobals
    Public gstrLIBID As String
    Public gstrOverrideKey As String
    Public gstrAutoLendUpdate As String
    Public gstrBorrowCancelData As String
    Public gstrMyCDrive As String
    Public gstrBorrowFolder As String
    Public gstrLoanFolder As String

    ' Receipt links already opened and receipt marker rows already written, for all ParseReciept instances.
    Public resultPagesProcessed As New List(Of String)
    Public recieptsProcessed As New List(Of String)

    Private ReadOnly cultureEnUS As New Globalization.CultureInfo("en-US")

    Public Sub logErr(ByVal msg As String)
        Try
            IO.File.AppendAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "QDPortalErrors.log"), DateTime.Now.ToString("s") & " " & msg & Environment.NewLine)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Loads the globals from the settings that frmPortalSetup saves.
    ''' </summary>
    Public Sub getString()
        gstrLIBID = GetSetting("QuickDOC", "NLM", "LIBID", "")
        gstrOverrideKey = GetSetting("QuickDOC", "NLM", "OverrideKey", "")
        gstrAutoLendUpdate = GetSetting("QuickDOC", "NLM", "autoUpdateLends", "Yes")
        gstrBorrowCancelData = GetSetting("QuickDOC", "NLM", "brwCancelData", "Yes")
        gstrMyCDrive = GetSetting("QuickDOC", "NLM", "MyCDrive", "C:\")
        gstrBorrowFolder = gstrMyCDrive & "QDBorrow\"
        gstrLoanFolder = gstrMyCDrive & "QDLoan\"
    End Sub

    Public Function findTextBetweenTwoStrings(ByVal text As String, ByVal startText As String, ByVal endText As String) As String
        Dim startIndex As Integer = text.IndexOf(startText)
        If startIndex < 0 Then Return ""
        startIndex += startText.Length
        Dim endIndex As Integer = text.IndexOf(endText, startIndex)
        If endIndex < 0 Then Return ""
        Return text.Substring(startIndex, endIndex - startIndex)
    End Function

    Public Function findTextBefoeAfterString(ByVal text As String, ByVal beforeOrAfter As String, ByVal marker As String) As String
        Dim index As Integer = text.IndexOf(marker)
        If index < 0 Then Return ""
        If beforeOrAfter = "after" Then Return text.Substring(index + marker.Length)
        Return text.Substring(0, index)
    End Function

    ' DOCLINE writes dates such as "Dec. 15, 2026, 3:45 p.m."; it throws on text that is no date.
    Private Function parseDoclineDate(ByVal dateText As String) As Date
        Return Date.Parse(dateText.Replace(".", ""), cultureEnUS)
    End Function

    Public Function convertDateStringToMachineFormat(ByVal dateText As String) As String
        Return parseDoclineDate(dateText).ToShortDateString
    End Function

    Public Function convertDateStringToInternationalMMM(ByVal dateText As String) As String
        Return parseDoclineDate(dateText).ToString("dd-MMM-yyyy", cultureEnUS)
    End Function
End Module
