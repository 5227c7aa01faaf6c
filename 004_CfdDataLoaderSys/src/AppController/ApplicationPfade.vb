Option Strict On
Option Explicit On

Imports System.IO

Namespace AppController
''' <summary>
''' Folders and files of one user, shared by the desktop, the service and the updater. All are
''' derived from the user's profile, so every program of that user finds the same ones.
''' </summary>
Public Class ApplicationPfade

    ''' <summary>
    ''' Declaration order matters here: field and property initializers run top to bottom, so
    ''' _AppDataPath must stay above every property that combines it, or Path.Combine would be given
    ''' Nothing.
    ''' </summary>
    Private ReadOnly _AppDataPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "CfdDataLoader")
    ''' <summary>
    ''' The stamp is taken once per instance, down to milliseconds, in the form yyyyMMdd_HHmmss_fff.
    ''' Both session log names of one instance therefore share it.
    ''' </summary>
    Private ReadOnly _SessionStamp As String = Now.ToString("yyyyMMdd_HHmmss_fff")

    Public ReadOnly Property UserAppLogPath As String = Path.Combine(_AppDataPath, "Log")
    Public ReadOnly Property ServiceAppLogPath As String = Path.Combine(_AppDataPath, "ServiceLog")
    Public ReadOnly Property InstallationPath As String = Path.Combine(_AppDataPath, "Program")
    Public ReadOnly Property UpdatePath As String = Path.Combine(_AppDataPath, "Update")
    Public ReadOnly Property UserAppSettingsFilename As String = Path.Combine(_AppDataPath, "ApplicationSettings.xml")
    ''' <summary>
    ''' This is the only path outside the CfdDataLoader folder: the Downloads folder of the user's
    ''' profile.
    ''' </summary>
    Public ReadOnly Property TransactionsDownloadPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "Downloads")

    ''' <summary>
    ''' The name is rebuilt on each read but from the fixed stamp, so every read of one instance
    ''' returns the same file name.
    ''' </summary>
    Public ReadOnly Property UserAppSessionLogFilename As String
        Get
            Return Path.Combine(UserAppLogPath, String.Format("CfdDataLoader_{0}.txt", _SessionStamp))
        End Get
    End Property

    Public ReadOnly Property ServiceAppSessionLogFilename As String
        Get
            Return Path.Combine(ServiceAppLogPath, String.Format("CfdDataService_{0}.txt", _SessionStamp))
        End Get
    End Property

    ''' <summary>
    ''' These are read from the environment once, when the instance is built, unlike the
    ''' ApplicationConstants properties, which read it on each access. An empty variable counts as
    ''' unset and gives the default.
    ''' </summary>
    Public ReadOnly Property FtpUserEntryPointURL As String = ApplicationConstants.Setting("CFD_UPDATE_FTP_URL", "ftp://updates.example/CfdDataLoader")
    Public ReadOnly Property FtpUserName As String = ApplicationConstants.Setting("CFD_UPDATE_FTP_USER", "anonymous")
    Public ReadOnly Property FtpUserPwd As String = ApplicationConstants.Setting("CFD_UPDATE_FTP_PASSWORD", "")

    Public Sub New()
        ' CreateDirectory leaves an existing folder and its files as they are, so building another
        ' instance changes nothing on disk.
        For Each Folder As String In {UserAppLogPath, ServiceAppLogPath, InstallationPath, UpdatePath, TransactionsDownloadPath}
            Directory.CreateDirectory(Folder)
        Next
    End Sub

End Class
End Namespace
