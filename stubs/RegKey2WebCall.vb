' STAND-IN: the client of the outside licence web service, which can't be had here.
' It is compiled into the program and always refuses.
Namespace RegKey2WebCall
    Public Class RegistrationSoapClient
        Public Function CheckRegistration(ByVal license As String, ByVal registration As String) As String
            Return "Invalid License"
        End Function
    End Class
End Namespace
