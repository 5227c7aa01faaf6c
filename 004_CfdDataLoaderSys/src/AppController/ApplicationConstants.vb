Option Strict On
Option Explicit On

Imports System.Net

Namespace AppController
''' <summary>
''' Addresses of the outside hosts. Each is read from its environment variable whenever it is
''' asked for, with the address the programs use in production as its default.
''' </summary>
Public NotInheritable Class ApplicationConstants

    Public Shared ReadOnly Property UpdateManifestURL As String
        Get
            Return Setting("CFD_UPDATE_MANIFEST_URL", "https://updates.example/download/CfdDataLoader/DeploymentManifest.xml")
        End Get
    End Property
    Public Shared ReadOnly Property IgLiveURL As String
        Get
            Return Setting("CFD_IG_LIVE_URL", "https://api.ig.com/gateway/deal")
        End Get
    End Property
    Public Shared ReadOnly Property IgDemoURL As String
        Get
            Return Setting("CFD_IG_DEMO_URL", "https://demo-api.ig.com/gateway/deal")
        End Get
    End Property
    Public Shared ReadOnly Property SmtpHost As String
        Get
            Return Setting("CFD_SMTP_HOST", "smtp.mail.example")
        End Get
    End Property
    Public Shared ReadOnly Property SmtpPort As Integer
        Get
            Return CInt(Setting("CFD_SMTP_PORT", "25"))
        End Get
    End Property
    Public Shared ReadOnly Property IpEchoURL As String
        Get
            Return Setting("CFD_IP_ECHO_URL", "https://api.ipify.org")
        End Get
    End Property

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
