Namespace My
    Partial Friend Class MyApplication
        ''' <summary>
        ''' Loads the settings, then shows the licence screen instead of the portal unless the licence passes.
        ''' </summary>
        Private Sub MyApplication_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            getString()
            If Not (checkBypassExp() OrElse checkLastWebCall()) Then
                Me.MainForm = Global.QDPortal2.frmLicense
            End If
        End Sub
    End Class
End Namespace
