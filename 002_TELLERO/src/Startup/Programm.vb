' Holds the process-wide state that the application context and forms share (paths, startup
' parameters, log, settings, update controller) and runs the desktop start sequence in Main. Main
' builds the paths, startup parameters and log first, because MyApplicationContext reads them when
' it is constructed, and that constructor then fills MyAppSettings. The update controller removes
' temp files and checks for an update; when one is required, the UI never starts. After the
' message loop ends, or is skipped, the log is closed, and only then is the update handler
' launched.
Namespace Startup
Public Module Programm
    Public ReadOnly Property CurrentVersion As String = "2.0.9.3"
    Private _MyAppPathObject As CfdDataLoaderSys.AppController.ApplicationPfade
    Public Property MyAppPathObject As CfdDataLoaderSys.AppController.ApplicationPfade
        Get
            Return _MyAppPathObject
        End Get
        Set(value As CfdDataLoaderSys.AppController.ApplicationPfade)
            _MyAppPathObject = value
        End Set
    End Property
    ''' <summary>
    ''' Main never assigns this; it stays Nothing until MyApplicationContext's constructor sets it,
    ''' so it is never filled when an update blocks the start.
    ''' </summary>
    Private _MyAppSettings As CfdDataLoaderSys.AppController.ApplicationSettings
    Public Property MyAppSettings As CfdDataLoaderSys.AppController.ApplicationSettings
        Get
            Return _MyAppSettings
        End Get
        Set(value As CfdDataLoaderSys.AppController.ApplicationSettings)
            _MyAppSettings = value
        End Set
    End Property
    Private _MyAppLog As CfdDataLoaderSys.AppController.ApplicationTraceListener
    Public Property MyAppLog As CfdDataLoaderSys.AppController.ApplicationTraceListener
        Get
            Return _MyAppLog
        End Get
        Set(value As CfdDataLoaderSys.AppController.ApplicationTraceListener)
            _MyAppLog = value
        End Set
    End Property
    Private _MyStartupParams As CfdDataLoaderSys.AppController.ApplicationStartupParams
    Public Property MyStartupParams As CfdDataLoaderSys.AppController.ApplicationStartupParams
        Get
            Return _MyStartupParams
        End Get
        Set(value As CfdDataLoaderSys.AppController.ApplicationStartupParams)
            _MyStartupParams = value
        End Set
    End Property
    Private _MySoftwareUpdate As CfdDataLoaderSys.BusinessLogic.SoftwareUpdateController
    Public Property MySoftwareUpdate As CfdDataLoaderSys.BusinessLogic.SoftwareUpdateController
        Get
            Return _MySoftwareUpdate
        End Get
        Set(value As CfdDataLoaderSys.BusinessLogic.SoftwareUpdateController)
            _MySoftwareUpdate = value
        End Set
    End Property

    Private _DlgInterface As CfdDataLoaderSys.BusinessLogic.BO.AccountData
    Public Property DlgInterface As CfdDataLoaderSys.BusinessLogic.BO.AccountData
        Get
            Return _DlgInterface
        End Get
        Set(value As CfdDataLoaderSys.BusinessLogic.BO.AccountData)
            _DlgInterface = value
        End Set
    End Property

    Public Sub Main()
        Application.EnableVisualStyles()
        '' Programmpfade initialisieren
        MyAppPathObject = New CfdDataLoaderSys.AppController.ApplicationPfade
        '' Get Startup Parameters
        MyStartupParams = New CfdDataLoaderSys.AppController.ApplicationStartupParams("DESKTOP")
        '' Logdatei einrichten
        MyAppLog = New CfdDataLoaderSys.AppController.ApplicationTraceListener(MyAppPathObject.UserAppSessionLogFilename, "CfdDataLoaderLog")
        ' Registering the listener with Trace sends all System.Diagnostics.Trace output to the
        ' session log file until it is removed below.
        System.Diagnostics.Trace.Listeners.Add(MyAppLog)
        MyAppLog.WriteApplicationStart()
        ' Check if Update ist required
        MySoftwareUpdate = New CfdDataLoaderSys.BusinessLogic.SoftwareUpdateController(MyAppPathObject, MyAppLog)
        MySoftwareUpdate.DeleteTempFiles()
        ' This must run before the branch below, since IsUpdateRequired is read both to skip the
        ' UI and again after the log is closed.
        MySoftwareUpdate.CheckUpdateReqired()
        If MySoftwareUpdate.IsUpdateRequired Then
            '' App Updatates required -> Do not Start App
        Else
            ' Blocks until the context's main form closes; the ApplicationExit handler saves the
            ' settings before this call returns.
            Application.Run(New MyApplicationContext)
        End If
        '' Write Application End to log
        MyAppLog.WriteApplicationExit()
        '' Release Log File Connection
        System.Diagnostics.Trace.Listeners.Remove(MyAppLog)
        ' Dispose runs after the listener is removed from Trace, so nothing writes to a closed log.
        MyAppLog.Dispose()
        MyAppLog = Nothing
        ' The update handler starts only after the log listener has been removed and disposed, so
        ' the session log file is already released when it runs.
        If MySoftwareUpdate.IsUpdateRequired Then
            '' Start Update With Elvvated Access
            MySoftwareUpdate.StartUpdateHandler(MyStartupParams)
        End If
    End Sub
End Module
End Namespace
