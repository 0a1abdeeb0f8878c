' Stand-in for WSE 3.0 (Microsoft.Web.Services3): the user name token that the client sets.

Namespace Microsoft.Web.Services3.Security.Tokens

    Public Enum PasswordOption
        SendPlainText
    End Enum

    Public Class UsernameToken

        Friend ReadOnly Username As String
        Friend ReadOnly Password As String

        Public Sub New(ByVal username As String, ByVal password As String, ByVal passwordOption As PasswordOption)
            Me.Username = username
            Me.Password = password
        End Sub

    End Class

End Namespace
