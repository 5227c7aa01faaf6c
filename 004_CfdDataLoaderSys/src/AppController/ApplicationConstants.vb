Option Strict On
Option Explicit On

Imports System.Net

Namespace AppController
''' <summary>
''' Addresses of the outside hosts. Each is read from its environment variable, with the
''' address the programs use in production as its default.
''' </summary>
Public NotInheritable Class ApplicationConstants

    Public Shared ReadOnly Property UpdateManifestURL As String = Setting("CFD_UPDATE_MANIFEST_URL", "https://updates.example/download/CfdDataLoader/DeploymentManifest.xml")
    Public Shared ReadOnly Property IgLiveURL As String = Setting("CFD_IG_LIVE_URL", "https://api.ig.com/gateway/deal")
    Public Shared ReadOnly Property IgDemoURL As String = Setting("CFD_IG_DEMO_URL", "https://demo-api.ig.com/gateway/deal")
    Public Shared ReadOnly Property SmtpHost As String = Setting("CFD_SMTP_HOST", "smtp.mail.example")
    Public Shared ReadOnly Property SmtpPort As Integer = CInt(Setting("CFD_SMTP_PORT", "25"))
    Public Shared ReadOnly Property IpEchoURL As String = Setting("CFD_IP_ECHO_URL", "https://api.ipify.org")

    ''' <summary>
    ''' The public address of this machine, as the IP echo service answers it.
    ''' </summary>
    Public Shared ReadOnly Property ExternalIpAddress As String
        Get
            Try
                Using Client As New WebClient
                    Return Client.DownloadString(IpEchoURL).Trim
                End Using
            Catch ex As Exception
                Return String.Format("not available ({0})", ex.Message)
            End Try
        End Get
    End Property

    Public Shared Function Setting(ByVal Name As String, ByVal DefaultValue As String) As String
        Dim Value As String = Environment.GetEnvironmentVariable(Name)
        If String.IsNullOrEmpty(Value) Then Return DefaultValue
        Return Value
    End Function

End Class
End Namespace
