' Stand-in for Redemption's SafeCurrentUser (Outlook's current user over COM). CreateObject finds it
' by its ProgId; it answers with this machine's user.
Namespace Redemption
    <Runtime.InteropServices.ProgId("SSOutlook.SSSafeCurrentUser")>
    Public Class SafeCurrentUser
        ' The SMTP form is known only when the EMAIL variable gives it; else "".
        Public ReadOnly Property SMTPAddress As String
            Get
                Return If(Environment.GetEnvironmentVariable("EMAIL"), "")
            End Get
        End Property

        Public ReadOnly Property Address As String
            Get
                Return Environment.UserName
            End Get
        End Property
    End Class
End Namespace
