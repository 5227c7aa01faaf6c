' Runs as a Windows service that watches one download folder for CSV files and uploads them. It
' also periodically pulls transactions for each broker account through an API controller. OnStart
' builds the path object, log, settings and update controller in that order, and stops at once if
' an update is due or the decrypted registration status is not "Registered". Otherwise it wires
' six FileSystemWatchers, uploads files already waiting and starts the sync timer. Each watcher
' handler re-checks for a software update and otherwise passes the file to UploadTransactionsFile
' or UploadChartDataFile, most of them only after a mapping check. The log listener is shared by
' every method and released last in OnStop, and OnStart relies on that to notice a stop requested
' during start.
Imports System.ServiceProcess
Imports System.Diagnostics
Imports System.IO
Imports CfdDataLoaderSys
Imports CfdDataLoaderSys.BusinessLogic
Imports CfdDataLoaderSys.AppController
Imports System.Timers


''' <summary>
''' The Service Control Manager calls OnStart and OnStop, and Main hands one instance to
''' ServiceBase.Run. All state below lives on that single instance and is shared by the start path,
''' the watcher handlers and the timer handler. Those handlers may run at the same time on different
''' thread-pool threads.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Public Class UploadService
    Inherits System.ServiceProcess.ServiceBase


    ''' <summary>
    ''' Source of every path used here: the session log file, the log folder pruned on start, and
    ''' the download folder that all six watchers and the pending-file scan share.
    ''' </summary>
    Private _MyAppPathObject As CfdDataLoaderSys.AppController.ApplicationPfade
    Public Property MyAppPathObject() As CfdDataLoaderSys.AppController.ApplicationPfade
        Get
            Return _MyAppPathObject
        End Get
        Set(ByVal value As CfdDataLoaderSys.AppController.ApplicationPfade)
            _MyAppPathObject = value
        End Set
    End Property

    ''' <summary>
    ''' Added to Trace.Listeners in OnStart, then removed, disposed and set to Nothing in OnStop.
    ''' Its being Nothing after a Stop requested during start is what OnStart tests to know the
    ''' service has already shut down.
    ''' </summary>
    Private _MyServiceLog As CfdDataLoaderSys.AppController.ApplicationTraceListener
    Public Property MyServiceLog() As CfdDataLoaderSys.AppController.ApplicationTraceListener
        Get
            Return _MyServiceLog
        End Get
        Set(ByVal value As CfdDataLoaderSys.AppController.ApplicationTraceListener)
            _MyServiceLog = value
        End Set
    End Property

    ''' <summary>
    ''' Created with the argument "SERVICE" and used only as the argument to StartUpdateHandler, in
    ''' OnStart and in each watcher handler.
    ''' </summary>
    Private _MyStartupParams As CfdDataLoaderSys.AppController.ApplicationStartupParams
    Public Property MyStartupParams() As CfdDataLoaderSys.AppController.ApplicationStartupParams
        Get
            Return _MyStartupParams
        End Get
        Set(ByVal value As CfdDataLoaderSys.AppController.ApplicationStartupParams)
            _MyStartupParams = value
        End Set
    End Property

    ''' <summary>
    ''' Replaced by a fresh controller on every watcher event, so it holds only the latest update
    ''' check. Handlers running at the same time all write this one field.
    ''' </summary>
    Private _MySoftwareUpdate As CfdDataLoaderSys.BusinessLogic.SoftwareUpdateController
    Public Property MySoftwareUpdate() As CfdDataLoaderSys.BusinessLogic.SoftwareUpdateController
        Get
            Return _MySoftwareUpdate
        End Get
        Set(ByVal value As CfdDataLoaderSys.BusinessLogic.SoftwareUpdateController)
            _MySoftwareUpdate = value
        End Set
    End Property

    ''' <summary>
    ''' Watches for transaction files. Its events go to MyTransactions_FSW_Renamed, which uploads
    ''' through UploadTransactionsFile without a mapping check.
    ''' </summary>
    Private _MyTransactions_FSW As FileSystemWatcher
    Public Property MyTransactions_FSW() As FileSystemWatcher
        Get
            Return _MyTransactions_FSW
        End Get
        Set(ByVal value As FileSystemWatcher)
            _MyTransactions_FSW = value
        End Set
    End Property

    ''' <summary>
    ''' Watches for prepared chart files, which are uploaded without the mapping check that the
    ''' other chart watchers need.
    ''' </summary>
    Private _MyChartDataPrepared_FSW As FileSystemWatcher
    Public Property MyChartDataPrepared_FSW() As FileSystemWatcher
        Get
            Return _MyChartDataPrepared_FSW
        End Get
        Set(ByVal value As FileSystemWatcher)
            _MyChartDataPrepared_FSW = value
        End Set
    End Property

    ''' <summary>
    ''' Watches for directly downloaded chart files. These are uploaded only if ImportAndUploadData
    ''' reports a mapping for them.
    ''' </summary>
    Private _MyChartDataDirectTV_FSW As FileSystemWatcher
    Public Property MyChartDataDirectTV_FSW() As FileSystemWatcher
        Get
            Return _MyChartDataDirectTV_FSW
        End Get
        Set(ByVal value As FileSystemWatcher)
            _MyChartDataDirectTV_FSW = value
        End Set
    End Property

    ''' <summary>
    ''' The only watcher that also reacts to Created, so its handler has to wait until the writer
    ''' has closed the file.
    ''' </summary>
    Private _MyChartDataDirectFR_FSW As FileSystemWatcher
    Public Property MyChartDataDirectFR_FSW() As FileSystemWatcher
        Get
            Return _MyChartDataDirectFR_FSW
        End Get
        Set(ByVal value As FileSystemWatcher)
            _MyChartDataDirectFR_FSW = value
        End Set
    End Property

    ''' <summary>
    ''' Chart-data watcher with its own file pattern in the shared folder. Its handler uploads only
    ''' with a mapping.
    ''' </summary>
    Private _MyChartDataCBOE_VIX_FSW As FileSystemWatcher
    Public Property MyChartDataCBOE_VIX_FSW() As FileSystemWatcher
        Get
            Return _MyChartDataCBOE_VIX_FSW
        End Get
        Set(ByVal value As FileSystemWatcher)
            _MyChartDataCBOE_VIX_FSW = value
        End Set
    End Property

    ''' <summary>
    ''' Chart-data watcher with its own file pattern in the shared folder. Its handler also uploads
    ''' only with a mapping.
    ''' </summary>
    Private _MyChartDataSETL_FSW As FileSystemWatcher
    Public Property MyChartDataSETL_FSW() As FileSystemWatcher
        Get
            Return _MyChartDataSETL_FSW
        End Get
        Set(ByVal value As FileSystemWatcher)
            _MyChartDataSETL_FSW = value
        End Set
    End Property

    ''' <summary>
    ''' Loaded in OnStart from the log and path object. It provides log retention limits, the
    ''' encrypted registration status, and the sync window and interval, and it is passed to every
    ''' import and API object.
    ''' </summary>
    Private _MyAppSettings As CfdDataLoaderSys.AppController.ApplicationSettings
    Public Property MyAppSettings() As CfdDataLoaderSys.AppController.ApplicationSettings
        Get
            Return _MyAppSettings
        End Get
        Set(ByVal value As CfdDataLoaderSys.AppController.ApplicationSettings)
            _MyAppSettings = value
        End Set
    End Property

    ''' <summary>
    ''' Built in OnStart only to decrypt the registration status and set to Nothing in OnStop. No
    ''' other method uses it.
    ''' </summary>
    Private _es As CfdDataLoaderSys.AppController.EncryptionServices

    ''' <summary>
    ''' Created by SetupApiSyncTimer only on a full start, so it is still Nothing when OnStart ends
    ''' early. OnStop checks for that before stopping it.
    ''' </summary>
    Private _ApiSyncTimer As Timer
    ''' <summary>
    ''' Window bounds copied from settings as text. MyApiSyncTimer_Elapsed compares them against the
    ''' clock formatted as "HH:mm:ss".
    ''' </summary>
    Private _ApiServiceOperationStart As String
    Private _ApiServiceOperationEnd As String
    ''' <summary>
    ''' Timer interval in milliseconds: the settings value in minutes times 60000.
    ''' </summary>
    Private _ApiServiceIntervall As Long
    ''' <summary>
    ''' True while an account loop runs, so an overlapping tick can skip. Set and cleared only in
    ''' MyApiSyncTimer_Elapsed.
    ''' </summary>
    Private _ApiSyncAllreadyInAction As Boolean


    ''' <summary>
    ''' Order matters here. The log needs the path object, settings need the log, and housekeeping
    ''' needs the retention values from settings. The update and registration checks come before any
    ''' watcher is enabled or the timer is made.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Cleared when an update or a missing registration stops the service, so the watcher and
        ' timer blocks at the end of this method are skipped.
        Dim doStart As Boolean = True

        '- ApplicationSpecific
        Me.MyAppPathObject = New CfdDataLoaderSys.AppController.ApplicationPfade
        ' Writes to the per-session log file named by the path object. The second argument labels
        ' this listener.
        Me.MyServiceLog = New CfdDataLoaderSys.AppController.ApplicationTraceListener(Me.MyAppPathObject.ServiceAppSessionLogFilename, "ServiceLog")
        Me.MyStartupParams = New CfdDataLoaderSys.AppController.ApplicationStartupParams("SERVICE")
        '- MyFileSystemWatcher#
        Me.MyTransactions_FSW = New FileSystemWatcher
        ' All six watchers are constructed here, before either early exit, because OnStop touches
        ' each of them without checking for Nothing. Leaving them until later would make OnStop
        ' fail after an update or registration stop.
        Me.MyChartDataPrepared_FSW = New FileSystemWatcher
        Me.MyChartDataDirectTV_FSW = New FileSystemWatcher
        Me.MyChartDataDirectFR_FSW = New FileSystemWatcher
        Me.MyChartDataCBOE_VIX_FSW = New FileSystemWatcher
        Me.MyChartDataSETL_FSW = New FileSystemWatcher
        '- MyStartupLog
        Trace.Listeners.Add(Me.MyServiceLog)
        ' The listener was added to Trace.Listeners just above, so this record and any later Trace
        ' output reach the session log.
        Me.MyServiceLog.WriteServiceStart()
        Me.MyServiceLog.WriteLine(String.Format("FileSystemWatcher DownloadPath: {0}", Me.MyAppPathObject.TransactionsDownloadPath), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
        '- Settings
        Me.MyAppSettings = New CfdDataLoaderSys.AppController.ApplicationSettings(Me.MyServiceLog, Me.MyAppPathObject)
        ' Prunes old files in the log folder using the day and file-count limits from settings, so
        ' it must follow the settings being loaded.
        Me.MyServiceLog.Housekeeping(Me.MyAppPathObject.ServiceAppLogPath, Me.MyAppSettings.LogRetentionDays, Me.MyAppSettings.LogRetentionFiles)

        '- Check Software-Updates
        Me.MySoftwareUpdate = New SoftwareUpdateController(Me.MyAppPathObject, Me.MyServiceLog)
        ' DeleteTempFiles runs first, then CheckUpdateReqired sets IsUpdateRequired for the test
        ' below. Every watcher handler repeats this same three-step sequence.
        Me.MySoftwareUpdate.DeleteTempFiles()
        Me.MySoftwareUpdate.CheckUpdateReqired()
        ' Stop is requested from inside OnStart and runs OnStop at once, which releases the log,
        ' so OnStart ends here.
        If Me.MySoftwareUpdate.IsUpdateRequired = True Then
            Me.MyServiceLog.WriteLine("Download and Install new Version starting now", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            ' The update handler is started while the log is still open, before Stop releases it.
            Me.MySoftwareUpdate.StartUpdateHandler(Me.MyStartupParams)
            doStart = False
            Me.Stop()
            Exit Sub
        End If

        '- check registration
        Me._es = New CfdDataLoaderSys.AppController.EncryptionServices("ENCRYPTION_KEY_PLACEHOLDER")
        ' The stored status is encrypted. It is decrypted here for the log and decrypted again for
        ' the test below.
        Me.MyServiceLog.WriteLine(String.Format("Registration Status: {0}", Me._es.DecryptData(Me.MyAppSettings.RegistrationStatus)), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
        ' Only the exact text "Registered" lets the service run. Any other decrypted value logs
        ' the reason and stops.
        If Me._es.DecryptData(Me.MyAppSettings.RegistrationStatus) <> "Registered" Then
            Me.MyServiceLog.WriteLine("Registration is not completed yet. Service Start not possible.", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            doStart = False
            ' Unlike the update branch, no Exit Sub follows. doStart being False is what keeps the
            ' rest of OnStart away from the log that OnStop has just released.
            Me.Stop()
        End If


        ' Watchers are enabled before the pending scan, so a file that arrives while the scan is
        ' running still raises an event.
        If doStart = True Then
            '- Setup FileSystemWatcher
            Me.SetupFileSystemWatcher()
            ' A watcher that could not start has stopped the service, and OnStop released the log.
            If Me.MyServiceLog Is Nothing Then Exit Sub
            '- Process pending files
            Me.ProcessPendingItems()
        End If

        ' Reached with doStart True only when registration passed and the watchers started. The
        ' timer is the last thing started.
        If doStart = True Then
            '- Setup Timer
            Me.SetupApiSyncTimer()
        End If
    End Sub


    ''' <summary>
    ''' Each watcher is first stopped from raising events, then its handler is detached, then it is
    ''' disposed, so no new event starts during teardown. Timer and log follow, and the log is
    ''' released last so that every earlier step can still write to it.
    ''' </summary>
    Protected Overrides Sub OnStop()
        '- Stop LoadMonitoring
        Me.MyTransactions_FSW.EnableRaisingEvents = False
        ' Only the Renamed handler is detached. MyChartDataDirectFR_FSW's Created subscription
        ' goes away with Dispose.
        RemoveHandler Me.MyTransactions_FSW.Renamed, AddressOf Me.MyTransactions_FSW_Renamed
        Me.MyTransactions_FSW.Dispose()
        Me.MyChartDataPrepared_FSW.EnableRaisingEvents = False
        RemoveHandler Me.MyChartDataPrepared_FSW.Renamed, AddressOf Me.MyChartDataPrepared_FSW_Renamed
        Me.MyChartDataPrepared_FSW.Dispose()

        Me.MyChartDataDirectTV_FSW.EnableRaisingEvents = False
        RemoveHandler Me.MyChartDataDirectTV_FSW.Renamed, AddressOf Me.MyChartDataDirectTV_FSW_Renamed
        Me.MyChartDataDirectTV_FSW.Dispose()

        Me.MyChartDataDirectFR_FSW.EnableRaisingEvents = False
        RemoveHandler Me.MyChartDataDirectFR_FSW.Renamed, AddressOf Me.MyChartDataDirectFR_FSW_Renamed
        Me.MyChartDataDirectFR_FSW.Dispose()

        Me.MyChartDataCBOE_VIX_FSW.EnableRaisingEvents = False
        RemoveHandler Me.MyChartDataCBOE_VIX_FSW.Renamed, AddressOf Me.MyChartDataCBOE_VIX_FSW_Renamed
        Me.MyChartDataCBOE_VIX_FSW.Dispose()

        Me.MyChartDataSETL_FSW.EnableRaisingEvents = False
        RemoveHandler Me.MyChartDataSETL_FSW.Renamed, AddressOf Me.MyChartDataSETL_FSW_Renamed
        Me.MyChartDataSETL_FSW.Dispose()

        '- EncryptionServices
        Me._es = Nothing

        '- Stop ApiSyncTimer
        If Me._ApiSyncTimer IsNot Nothing Then
            ' Stops further ticks. A tick that is already running is not waited for and keeps
            ' using the log.
            Me._ApiSyncTimer.Stop()
        End If

        '- Stop Service
        Me.MyServiceLog.WriteServiceStop()
        ' The stop record was written above while the listener was still registered. Remove comes
        ' before Dispose so that no Trace call reaches a disposed listener.
        Trace.Listeners.Remove(Me.MyServiceLog)
        Me.MyServiceLog.Dispose()
        ' Setting Nothing is the signal that OnStart checks right after SetupFileSystemWatcher.
        Me.MyServiceLog = Nothing
    End Sub

    ''' <summary>
    ''' Configures the six watchers in turn, all on the same download folder, each with its own name
    ''' pattern and top-level only. NotifyFilter FileName limits events to name changes. Most
    ''' watchers are wired only to Renamed, so a file is noticed when it gets its final name through
    ''' a rename. Only MyChartDataDirectFR_FSW also handles a file written directly under that name.
    ''' </summary>
    Private Sub SetupFileSystemWatcher()
        '- Transactions
        Me.MyServiceLog.WriteLine("Listening to DownloadFolder for IG-Transactions starting now.", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
        Try
            ' Setting Path to a folder that does not exist throws ArgumentException. That lands in
            ' the Catch below and stops the service before any watcher is enabled.
            Me.MyTransactions_FSW.Path = Me.MyAppPathObject.TransactionsDownloadPath
            Me.MyTransactions_FSW.Filter = "TransactionHistory*.csv"
            Me.MyTransactions_FSW.IncludeSubdirectories = False
            ' 8192 bytes is the library's default event buffer. If many names change at once it
            ' can overflow, and the watcher then loses events.
            Me.MyTransactions_FSW.InternalBufferSize = 8192
            Me.MyTransactions_FSW.NotifyFilter = System.IO.NotifyFilters.FileName
            ' Removing before adding keeps exactly one subscription if this setup ever runs twice
            ' on the same watcher. Removing a handler that is not attached does nothing.
            RemoveHandler Me.MyTransactions_FSW.Renamed, AddressOf Me.MyTransactions_FSW_Renamed
            AddHandler Me.MyTransactions_FSW.Renamed, AddressOf Me.MyTransactions_FSW_Renamed
            ' Events start only from here and arrive on thread-pool threads, so this handler can
            ' already run while the next watchers are still being configured.
            Me.MyTransactions_FSW.EnableRaisingEvents = True
            Me.MyServiceLog.WriteLine(String.Format("FileSystemWatcher for IG-Transactions is now listening to {0} Filter: {1}", Me.MyAppPathObject.TransactionsDownloadPath, Me.MyTransactions_FSW.Filter), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
        Catch ex As Exception
            ' Each watcher has its own Try. A failing block stops the service, which runs OnStop at
            ' once, so no further watcher is set up.
            Me.MyServiceLog.WriteLine(String.Format("Error: FileSystemWatcher for IG-Transactions could not start. {0}", ex.Message), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            Me.Stop()
            Exit Sub
        End Try

        '- Prepared TV-ChartData
        Me.MyServiceLog.WriteLine("Listening to DownloadFolder for prepared TV-ChartData starting now.", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
        Try
            ' Same folder as the transactions watcher. Each watcher differs only in Filter and in
            ' the handler it calls.
            Me.MyChartDataPrepared_FSW.Path = Me.MyAppPathObject.TransactionsDownloadPath
            Me.MyChartDataPrepared_FSW.Filter = "TradingView_*.csv"
            Me.MyChartDataPrepared_FSW.IncludeSubdirectories = False
            Me.MyChartDataPrepared_FSW.InternalBufferSize = 8192
            Me.MyChartDataPrepared_FSW.NotifyFilter = System.IO.NotifyFilters.FileName
            RemoveHandler Me.MyChartDataPrepared_FSW.Renamed, AddressOf Me.MyChartDataPrepared_FSW_Renamed
            AddHandler Me.MyChartDataPrepared_FSW.Renamed, AddressOf Me.MyChartDataPrepared_FSW_Renamed
            Me.MyChartDataPrepared_FSW.EnableRaisingEvents = True
            Me.MyServiceLog.WriteLine(String.Format("FileSystemWatcher for prepared TV-ChartData is now listening to {0} Filter: {1}", Me.MyAppPathObject.TransactionsDownloadPath, Me.MyChartDataPrepared_FSW.Filter), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
        Catch ex As Exception
            Me.MyServiceLog.WriteLine(String.Format("Error: FileSystemWatcher for prepared TV-ChartData could not start. {0}", ex.Message), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            Me.Stop()
            Exit Sub
        End Try

        '- Direct TradingView-ChartDatafiles
        Me.MyServiceLog.WriteLine("Listening to DownloadFolder for direct TV-ChartData starting now.", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
        Try
            Me.MyChartDataDirectTV_FSW.Path = Me.MyAppPathObject.TransactionsDownloadPath
            Me.MyChartDataDirectTV_FSW.Filter = "IG_*.csv"
            Me.MyChartDataDirectTV_FSW.IncludeSubdirectories = False
            Me.MyChartDataDirectTV_FSW.InternalBufferSize = 8192
            Me.MyChartDataDirectTV_FSW.NotifyFilter = System.IO.NotifyFilters.FileName
            RemoveHandler Me.MyChartDataDirectTV_FSW.Renamed, AddressOf Me.MyChartDataDirectTV_FSW_Renamed
            AddHandler Me.MyChartDataDirectTV_FSW.Renamed, AddressOf Me.MyChartDataDirectTV_FSW_Renamed
            Me.MyChartDataDirectTV_FSW.EnableRaisingEvents = True
            Me.MyServiceLog.WriteLine(String.Format("FileSystemWatcher for direct TV-ChartData is now listening to {0} Filter: {1}", Me.MyAppPathObject.TransactionsDownloadPath, Me.MyChartDataDirectTV_FSW.Filter), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
        Catch ex As Exception
            Me.MyServiceLog.WriteLine(String.Format("Error: FileSystemWatcher for direct TV-ChartData could not start. {0}", ex.Message), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            Me.Stop()
            Exit Sub
        End Try

        '- Direct FirstRate-ChartDatafiles
        Me.MyServiceLog.WriteLine("Listening to DownloadFolder for direct FirstRate-ChartData starting now.", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
        Try
            Me.MyChartDataDirectFR_FSW.Path = Me.MyAppPathObject.TransactionsDownloadPath
            Me.MyChartDataDirectFR_FSW.Filter = "FirstRate_*.csv"
            Me.MyChartDataDirectFR_FSW.IncludeSubdirectories = False
            Me.MyChartDataDirectFR_FSW.InternalBufferSize = 8192
            Me.MyChartDataDirectFR_FSW.NotifyFilter = System.IO.NotifyFilters.FileName
            RemoveHandler Me.MyChartDataDirectFR_FSW.Renamed, AddressOf Me.MyChartDataDirectFR_FSW_Renamed
            AddHandler Me.MyChartDataDirectFR_FSW.Renamed, AddressOf Me.MyChartDataDirectFR_FSW_Renamed
            ' Created goes to the same handler as Renamed. RenamedEventArgs derives from
            ' FileSystemEventArgs, so one handler signature serves both events, and e.FullPath is
            ' the new name after a rename.
            RemoveHandler Me.MyChartDataDirectFR_FSW.Created, AddressOf Me.MyChartDataDirectFR_FSW_Renamed
            AddHandler Me.MyChartDataDirectFR_FSW.Created, AddressOf Me.MyChartDataDirectFR_FSW_Renamed
            Me.MyChartDataDirectFR_FSW.EnableRaisingEvents = True
            Me.MyServiceLog.WriteLine(String.Format("FileSystemWatcher for direct FirstRate-ChartData is now listening to {0} Filter: {1}", Me.MyAppPathObject.TransactionsDownloadPath, Me.MyChartDataDirectFR_FSW.Filter), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
        Catch ex As Exception
            Me.MyServiceLog.WriteLine(String.Format("Error: FileSystemWatcher for direct FirstRate-ChartData could not start. {0}", ex.Message), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            Me.Stop()
            Exit Sub
        End Try

        '- Direct TradingView-CBOE-VIX-ChartData
        Me.MyServiceLog.WriteLine("Listening to DownloadFolder for direct TradingView-CBOE-VIX-ChartData starting now.", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
        Try
            Me.MyChartDataCBOE_VIX_FSW.Path = Me.MyAppPathObject.TransactionsDownloadPath
            Me.MyChartDataCBOE_VIX_FSW.Filter = "CBOE_DLY_VIX*.csv"
            Me.MyChartDataCBOE_VIX_FSW.IncludeSubdirectories = False
            Me.MyChartDataCBOE_VIX_FSW.InternalBufferSize = 8192
            Me.MyChartDataCBOE_VIX_FSW.NotifyFilter = System.IO.NotifyFilters.FileName
            RemoveHandler Me.MyChartDataCBOE_VIX_FSW.Renamed, AddressOf Me.MyChartDataCBOE_VIX_FSW_Renamed
            AddHandler Me.MyChartDataCBOE_VIX_FSW.Renamed, AddressOf Me.MyChartDataCBOE_VIX_FSW_Renamed
            Me.MyChartDataCBOE_VIX_FSW.EnableRaisingEvents = True
            Me.MyServiceLog.WriteLine(String.Format("FileSystemWatcher for direct TradingView-CBOE-VIX-ChartData is now listening to {0} Filter: {1}", Me.MyAppPathObject.TransactionsDownloadPath, Me.MyChartDataCBOE_VIX_FSW.Filter), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
        Catch ex As Exception
            Me.MyServiceLog.WriteLine(String.Format("Error: FileSystemWatcher for direct TradingView_CBOE_VIX-ChartData could not start. {0}", ex.Message), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            Me.Stop()
            Exit Sub
        End Try

        '-Trading View upload CME E-mini S&P settlement price per bar
        Me.MyServiceLog.WriteLine("Listening to DownloadFolder for direct TradingView-CME-SettlementPrice-ChartData starting now.", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
        Try
            Me.MyChartDataSETL_FSW.Path = Me.MyAppPathObject.TransactionsDownloadPath
            Me.MyChartDataSETL_FSW.Filter = "CME_MINI_DL_ES*.csv"
            Me.MyChartDataSETL_FSW.IncludeSubdirectories = False
            Me.MyChartDataSETL_FSW.InternalBufferSize = 8192
            Me.MyChartDataSETL_FSW.NotifyFilter = System.IO.NotifyFilters.FileName
            RemoveHandler Me.MyChartDataSETL_FSW.Renamed, AddressOf Me.MyChartDataSETL_FSW_Renamed
            AddHandler Me.MyChartDataSETL_FSW.Renamed, AddressOf Me.MyChartDataSETL_FSW_Renamed
            Me.MyChartDataSETL_FSW.EnableRaisingEvents = True
            Me.MyServiceLog.WriteLine(String.Format("FileSystemWatcher for direct TradingView-CME-SettlementPrice-ChartData is now listening to {0} Filter: {1}", Me.MyAppPathObject.TransactionsDownloadPath, Me.MyChartDataSETL_FSW.Filter), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
        Catch ex As Exception
            Me.MyServiceLog.WriteLine(String.Format("Error: FileSystemWatcher for direct TradingView-CME-SettlementPrice-ChartData could not start. {0}", ex.Message), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            ' As the last block it needs no Exit Sub. OnStart's check for a Nothing log catches
            ' this stop as well.
            Me.Stop()
        End Try
    End Sub


    '- FILE HANDLER TRANSACTIONS
    Private Sub MyTransactions_FSW_Renamed(ByVal sender As Object, ByVal e As FileSystemEventArgs)
        '- Process renamed item
        '- Check Software-Updates
        Me.MySoftwareUpdate = New SoftwareUpdateController(Me.MyAppPathObject, Me.MyServiceLog)
        ' Each event builds a new controller and checks for updates before it touches the file. If
        ' an update is due, the file stays where it is and the service stops, and the next OnStart
        ' finds the file again in ProcessPendingItems.
        Me.MySoftwareUpdate.DeleteTempFiles()
        Me.MySoftwareUpdate.CheckUpdateReqired()
        If Me.MySoftwareUpdate.IsUpdateRequired = True Then
            Me.MyServiceLog.WriteLine("Download and Install new Version starting now", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            Me.MySoftwareUpdate.StartUpdateHandler(Me.MyStartupParams)
            Me.Stop()
        Else
            ' For a rename, FullPath is the new name, which is the one that matched the filter.
            Dim sFN As String = Path.GetFileName(e.FullPath)
            Me.MyServiceLog.WriteLine(String.Format("New IG-Transactionsfile detected: {0}", sFN), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            ' Transaction files get no mapping check. The file name is validated inside
            ' UploadTransactionsFile.
            Me.UploadTransactionsFile(e.FullPath)
        End If
    End Sub


    '- FILE HANDLER PREPARED TV-ChartData
    Private Sub MyChartDataPrepared_FSW_Renamed(ByVal sender As Object, ByVal e As FileSystemEventArgs)
        '- Check Software-Updates
        Me.MySoftwareUpdate = New SoftwareUpdateController(Me.MyAppPathObject, Me.MyServiceLog)
        ' Same update gate as the transactions handler: if an update is due, the file is left for
        ' the next start's pending scan.
        Me.MySoftwareUpdate.DeleteTempFiles()
        Me.MySoftwareUpdate.CheckUpdateReqired()
        If Me.MySoftwareUpdate.IsUpdateRequired = True Then
            Me.MyServiceLog.WriteLine("Download and Install new Version starting now", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            Me.MySoftwareUpdate.StartUpdateHandler(Me.MyStartupParams)
            Me.Stop()
        Else
            Dim sFN As String = Path.GetFileName(e.FullPath)
            Me.MyServiceLog.WriteLine(String.Format("New TV-ChartDatafile detected: {0}", sFN), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            ' Prepared chart files go straight to the upload, without the mapping check the direct
            ' chart handlers require.
            Me.UploadChartDataFile(e.FullPath)
        End If
    End Sub

    '- FILE HANDLER DIRECT TV-ChartData
    Private Sub MyChartDataDirectTV_FSW_Renamed(ByVal sender As Object, ByVal e As FileSystemEventArgs)
        '- Check Software-Updates
        Me.MySoftwareUpdate = New SoftwareUpdateController(Me.MyAppPathObject, Me.MyServiceLog)
        ' Same update gate as the other handlers.
        Me.MySoftwareUpdate.DeleteTempFiles()
        Me.MySoftwareUpdate.CheckUpdateReqired()
        If Me.MySoftwareUpdate.IsUpdateRequired = True Then
            Me.MyServiceLog.WriteLine("Download and Install new Version starting now", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            Me.MySoftwareUpdate.StartUpdateHandler(Me.MyStartupParams)
            Me.Stop()
        Else
            Dim sFN As String = Path.GetFileName(e.FullPath)
            Me.MyServiceLog.WriteLine(String.Format("New TV-ChartDatafile detected: {0}", sFN), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            '- check if a mapping exist
            Using objImportFile As CfdDataLoaderSys.BusinessLogic.ImportAndUploadData = New CfdDataLoaderSys.BusinessLogic.ImportAndUploadData(e.FullPath, Me.MyServiceLog, Me.MyAppSettings)
                ' This ImportAndUploadData instance only answers whether a mapping exists for the
                ' file. The upload itself builds a second instance inside UploadChartDataFile
                ' while this one is still open.
                If objImportFile.CheckExistMapping() = True Then
                    Me.MyServiceLog.WriteLine(String.Format("Correct mapping for {0} identified.", Path.GetFileNameWithoutExtension(e.FullPath)), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                    Me.UploadChartDataFile(e.FullPath)
                Else
                    ' Without a mapping the file is only logged and left in the folder. The
                    ' pending scan sees it again on the next start and skips it again unless a
                    ' mapping has been added by then.
                    Me.MyServiceLog.WriteLine(String.Format("No mapping for {0} found.", Path.GetFileNameWithoutExtension(e.FullPath)), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                End If
            End Using
        End If
    End Sub

    '- FILE HANDLER Firstrate-ChartData
    Private Sub MyChartDataDirectFR_FSW_Renamed(ByVal sender As Object, ByVal e As FileSystemEventArgs)
        ' A file written directly raises Created while it is still being written, so it is handled
        ' once its writer has closed it.
        Do While File.Exists(e.FullPath)
            ' An exclusive open succeeds only when no other handle to the file is open, and the
            ' handle is closed again at once. Only IOException is retried, with no retry limit.
            ' The loop also ends when the file no longer exists.
            Try
                File.Open(e.FullPath, FileMode.Open, FileAccess.Read, FileShare.None).Dispose()
                Exit Do
            Catch ex As IOException
                ' Waits 500 ms between tries on this thread-pool thread. Events from other
                ' watchers still run on other threads meanwhile.
                Threading.Thread.Sleep(500)
            End Try
        Loop
        '- Check Software-Updates
        Me.MySoftwareUpdate = New SoftwareUpdateController(Me.MyAppPathObject, Me.MyServiceLog)
        ' The update gate runs only after the file has been released by its writer.
        Me.MySoftwareUpdate.DeleteTempFiles()
        Me.MySoftwareUpdate.CheckUpdateReqired()
        If Me.MySoftwareUpdate.IsUpdateRequired = True Then
            Me.MyServiceLog.WriteLine("Download and Install new Version starting now", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            Me.MySoftwareUpdate.StartUpdateHandler(Me.MyStartupParams)
            Me.Stop()
        Else
            Dim sFN As String = Path.GetFileName(e.FullPath)
            Me.MyServiceLog.WriteLine(String.Format("New FR-ChartDatafile detected: {0}", sFN), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            '- check if a mapping exist
            Using objImportFile As CfdDataLoaderSys.BusinessLogic.ImportAndUploadData = New CfdDataLoaderSys.BusinessLogic.ImportAndUploadData(e.FullPath, Me.MyServiceLog, Me.MyAppSettings)
                ' Mapping check as in MyChartDataDirectTV_FSW_Renamed. Without a mapping, the file
                ' stays in the folder.
                If objImportFile.CheckExistMapping() = True Then
                    Me.MyServiceLog.WriteLine(String.Format("Correct mapping for {0} identified.", Path.GetFileNameWithoutExtension(e.FullPath)), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                    Me.UploadChartDataFile(e.FullPath)
                Else
                    Me.MyServiceLog.WriteLine(String.Format("No mapping for {0} found.", Path.GetFileNameWithoutExtension(e.FullPath)), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Same flow as MyChartDataDirectTV_FSW_Renamed: the update gate, then an upload only when a
    ''' mapping exists, otherwise a log line.
    ''' </summary>
    Private Sub MyChartDataCBOE_VIX_FSW_Renamed(ByVal sender As Object, ByVal e As FileSystemEventArgs)
        '- Check Software-Updates
        Me.MySoftwareUpdate = New SoftwareUpdateController(Me.MyAppPathObject, Me.MyServiceLog)
        Me.MySoftwareUpdate.DeleteTempFiles()
        Me.MySoftwareUpdate.CheckUpdateReqired()
        If Me.MySoftwareUpdate.IsUpdateRequired = True Then
            Me.MyServiceLog.WriteLine("Download and Install new Version starting now", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            Me.MySoftwareUpdate.StartUpdateHandler(Me.MyStartupParams)
            Me.Stop()
        Else
            Dim sFN As String = Path.GetFileName(e.FullPath)
            Me.MyServiceLog.WriteLine(String.Format("New CBOE-VIX-ChartDatafile detected: {0}", sFN), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            '- check if a mapping exist
            Using objImportFile As CfdDataLoaderSys.BusinessLogic.ImportAndUploadData = New CfdDataLoaderSys.BusinessLogic.ImportAndUploadData(e.FullPath, Me.MyServiceLog, Me.MyAppSettings)
                If objImportFile.CheckExistMapping() = True Then
                    Me.MyServiceLog.WriteLine(String.Format("Correct mapping for {0} identified.", Path.GetFileNameWithoutExtension(e.FullPath)), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                    Me.UploadChartDataFile(e.FullPath)
                Else
                    Me.MyServiceLog.WriteLine(String.Format("No mapping for {0} found.", Path.GetFileNameWithoutExtension(e.FullPath)), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Same flow as MyChartDataDirectTV_FSW_Renamed for this watcher's pattern: the update gate,
    ''' then an upload only with a mapping.
    ''' </summary>
    Private Sub MyChartDataSETL_FSW_Renamed(ByVal sender As Object, ByVal e As FileSystemEventArgs)
        '- Check Software-Updates
        Me.MySoftwareUpdate = New SoftwareUpdateController(Me.MyAppPathObject, Me.MyServiceLog)
        Me.MySoftwareUpdate.DeleteTempFiles()
        Me.MySoftwareUpdate.CheckUpdateReqired()
        If Me.MySoftwareUpdate.IsUpdateRequired = True Then
            Me.MyServiceLog.WriteLine("Download and Install new Version starting now", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            Me.MySoftwareUpdate.StartUpdateHandler(Me.MyStartupParams)
            Me.Stop()
        Else
            Dim sFN As String = Path.GetFileName(e.FullPath)
            Me.MyServiceLog.WriteLine(String.Format("New CME-SettlementPrice-ChartDatafile detected: {0}", sFN), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            '- check if a mapping exist
            Using objImportFile As CfdDataLoaderSys.BusinessLogic.ImportAndUploadData = New CfdDataLoaderSys.BusinessLogic.ImportAndUploadData(e.FullPath, Me.MyServiceLog, Me.MyAppSettings)
                If objImportFile.CheckExistMapping() = True Then
                    Me.MyServiceLog.WriteLine(String.Format("Correct mapping for {0} identified.", Path.GetFileNameWithoutExtension(e.FullPath)), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                    Me.UploadChartDataFile(e.FullPath)
                Else
                    Me.MyServiceLog.WriteLine(String.Format("No mapping for {0} found.", Path.GetFileNameWithoutExtension(e.FullPath)), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Handles files that arrived while the service was not running, because the watchers report
    ''' only changes made after they are enabled. It routes files like the handlers do but runs no
    ''' update check. Transaction and prepared chart files are uploaded directly, and the other four
    ''' patterns only with a mapping.
    ''' </summary>
    Private Sub ProcessPendingItems()
        '- Process pending files in downloads directory
        Me.MyServiceLog.WriteLine("Process pending files started", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
        ' Counts files whose name matched, not successful uploads. For example, one transactions
        ' file and two direct chart files without a mapping give 3.
        Dim iAnzProcessed As Integer
        ' Top-level files only, like the watchers. The folder already passed the watcher Path
        ' check just before, so it exists here.
        Dim entries As String() = Directory.GetFiles(Me.MyAppPathObject.TransactionsDownloadPath)
        For Each entry In entries
            '- IG-Transactionsfiles
            If Path.GetFileName(entry) Like "TransactionHistory*.csv" Then
                Me.MyServiceLog.WriteLine(String.Format("Process pending IG-Transactionfiles: {0}", Path.GetFileName(entry)), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                iAnzProcessed += 1
                Me.UploadTransactionsFile(entry)
            End If

            '- TV-Chart Data prepared by CFD-Manager
            If Path.GetFileName(entry) Like "TradingView_*.csv" Then
                Me.MyServiceLog.WriteLine(String.Format("Process pending prepared TV-ChartDatafiles: {0}", Path.GetFileName(entry)), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                iAnzProcessed += 1
                ' Prepared chart files are uploaded without a mapping check, as in their watcher
                ' handler.
                Me.UploadChartDataFile(entry)
            End If

            '- TV-Chart Data downloaded from DirectTV
            If Path.GetFileName(entry) Like "IG_*.csv" Then
                Me.MyServiceLog.WriteLine(String.Format("Process pending direct TV-ChartDatafiles: {0}", Path.GetFileName(entry)), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                iAnzProcessed += 1
                '- check if a mapping exist
                Using objImportFile As CfdDataLoaderSys.BusinessLogic.ImportAndUploadData = New CfdDataLoaderSys.BusinessLogic.ImportAndUploadData(entry, Me.MyServiceLog, Me.MyAppSettings)
                    ' Unlike the watcher handlers, a file without a mapping is skipped here
                    ' without any log line.
                    If objImportFile.CheckExistMapping() = True Then
                        Me.UploadChartDataFile(entry)
                    End If
                End Using
            End If

            If Path.GetFileName(entry) Like "FirstRate_*.csv" Then
                Me.MyServiceLog.WriteLine(String.Format("Process pending direct FirstRate-ChartDatafiles: {0}", Path.GetFileName(entry)), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                iAnzProcessed += 1
                '- check if a mapping exist
                Using objImportFile As CfdDataLoaderSys.BusinessLogic.ImportAndUploadData = New CfdDataLoaderSys.BusinessLogic.ImportAndUploadData(entry, Me.MyServiceLog, Me.MyAppSettings)
                    If objImportFile.CheckExistMapping() = True Then
                        ' The mapping check is the same as above. The exclusive-open wait from the
                        ' watcher handler is not needed for a file that was already present at
                        ' start.
                        Me.UploadChartDataFile(entry)
                    End If
                End Using
            End If

            If Path.GetFileName(entry) Like "CBOE_DLY_VIX*.csv" Then
                Me.MyServiceLog.WriteLine(String.Format("Process pending TradingView-CBOE-VIX-ChartData: {0}", Path.GetFileName(entry)), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                iAnzProcessed += 1
                '- check if a mapping exist
                Using objImportFile As CfdDataLoaderSys.BusinessLogic.ImportAndUploadData = New CfdDataLoaderSys.BusinessLogic.ImportAndUploadData(entry, Me.MyServiceLog, Me.MyAppSettings)
                    If objImportFile.CheckExistMapping() = True Then
                        Me.UploadChartDataFile(entry)
                    End If
                End Using
            End If

            If Path.GetFileName(entry) Like "CME_MINI_DL_ES*.csv" Then
                Me.MyServiceLog.WriteLine(String.Format("Process pending TradingView-CME-SettlementPrice-ChartData: {0}", Path.GetFileName(entry)), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                iAnzProcessed += 1
                '- check if a mapping exist
                Using objImportFile As CfdDataLoaderSys.BusinessLogic.ImportAndUploadData = New CfdDataLoaderSys.BusinessLogic.ImportAndUploadData(entry, Me.MyServiceLog, Me.MyAppSettings)
                    If objImportFile.CheckExistMapping() = True Then
                        Me.UploadChartDataFile(entry)
                    End If
                End Using
            End If
        Next
        ' For an empty folder the loop does not run and the count logged is 0.
        Me.MyServiceLog.WriteLine(String.Format("Start process pending files completed. {0} files processed", iAnzProcessed), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
    End Sub


    '- LOADHANDLER TRANSACTIONS
    Private Sub UploadTransactionsFile(ByVal csvFileFullPath As String)
        ' Validates the file name, then imports and uploads the CSV through ImportAndUploadData.
        ' It logs one result line between two separator lines.
        Me.MyServiceLog.WriteLine("Upload IG-Transactions started", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
        Me.MyServiceLog.WriteLine("-------------------------------------------------------------------------------------------------------", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)

        ' Set by either step. An invalid name skips the upload and leaves the file in the folder.
        Dim hasError As Boolean
        '- Check File
        Dim objTransactionsFileNameValidator As CfdDataLoaderSys.BusinessLogic.TransactionsFileNameValidator = New CfdDataLoaderSys.BusinessLogic.TransactionsFileNameValidator(Me.MyServiceLog, csvFileFullPath)
        ' The validator runs outside the Try, so an exception it throws is not caught here and
        ' reaches the caller.
        If objTransactionsFileNameValidator.isFileValid = False Then
            Me.MyServiceLog.WriteLine(String.Format("Invalid FileName: {0}", objTransactionsFileNameValidator.ValidationMessage), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            hasError = True
        Else
            Me.MyServiceLog.WriteLine(String.Format("Successfully validated FileName: {0}", csvFileFullPath), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            hasError = False
        End If

        '- Upload File
        If hasError = False Then
            Me.MyServiceLog.WriteLine(String.Format("Start Uploading IG-Transactions Csv-File: {0}", csvFileFullPath), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            Try
                Using objImportFile As CfdDataLoaderSys.BusinessLogic.ImportAndUploadData = New CfdDataLoaderSys.BusinessLogic.ImportAndUploadData(csvFileFullPath, Me.MyServiceLog, Me.MyAppSettings)
                    ' Asks the import object to delete the file once the upload is done.
                    objImportFile.DeleteFileAfterUpload = True
                    objImportFile.DoImportTransactionsCsvFile()
                    ' HasError is read before End Using disposes the object.
                    hasError = objImportFile.HasError
                End Using
            Catch ex As Exception
                ' Exceptions from construction or import are logged by message only and count as
                ' an error, so the next file is still handled.
                Me.MyServiceLog.WriteLine(String.Format("Failed: {0}", ex.Message), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                hasError = True
            End Try
        End If

        If hasError = False Then
            Me.MyServiceLog.WriteLine("Upload IG-Transactions completed successfully", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
        Else
            Me.MyServiceLog.WriteLine("Upload IG-Transactions completed with Error", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
        End If

        Me.MyServiceLog.WriteLine("-------------------------------------------------------------------------------------------------------", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
    End Sub


    '- LOADHANDLER ChartData
    Private Sub UploadChartDataFile(ByVal csvFileFullPath As String)
        ' Mirrors UploadTransactionsFile, using the chart-data name validator and
        ' DoImportChartDataCsvFile. Callers decide beforehand whether a mapping is required.
        Me.MyServiceLog.WriteLine("Upload ChartData started", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
        Me.MyServiceLog.WriteLine("-------------------------------------------------------------------------------------------------------", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
        Dim hasError As Boolean

        '- Check File
        Dim objChartDataFileNameValidator As CfdDataLoaderSys.BusinessLogic.ChartDataFileNameValidator = New CfdDataLoaderSys.BusinessLogic.ChartDataFileNameValidator(Me.MyServiceLog, csvFileFullPath)
        ' An invalid name skips the import, so the file stays in the folder.
        If objChartDataFileNameValidator.isFileValid = False Then
            Me.MyServiceLog.WriteLine(String.Format("Invalid FileName: {0}", objChartDataFileNameValidator.ValidationMessage), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            hasError = True
        Else
            Me.MyServiceLog.WriteLine(String.Format("Successfully validated FileName: {0}", csvFileFullPath), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            hasError = False
        End If

        '- Upload File
        If hasError = False Then
            Me.MyServiceLog.WriteLine(String.Format("Start Uploading ChartData Csv-File: {0}", csvFileFullPath), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            Try
                Using objImportFile As CfdDataLoaderSys.BusinessLogic.ImportAndUploadData = New CfdDataLoaderSys.BusinessLogic.ImportAndUploadData(csvFileFullPath, Me.MyServiceLog, Me.MyAppSettings)
                    ' Asks the import object to delete the chart file once the upload is done.
                    objImportFile.DeleteFileAfterUpload = True
                    objImportFile.DoImportChartDataCsvFile()
                    ' Read before End Using disposes the object.
                    hasError = objImportFile.HasError
                End Using
            Catch ex As Exception
                ' Logged by message only. An error counts as a failed upload and is not passed on.
                Me.MyServiceLog.WriteLine(String.Format("Failed: {0}", ex.Message), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                hasError = True
            End Try

        End If

        If hasError = False Then
            Me.MyServiceLog.WriteLine("Upload ChartData completed successfully", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
        Else
            Me.MyServiceLog.WriteLine("Upload ChartData completed with Error", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
        End If

        Me.MyServiceLog.WriteLine("-------------------------------------------------------------------------------------------------------", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
    End Sub

    '-Api-Synchronization
    Private Sub SetupApiSyncTimer()
        '- setup ApiSyncTimer
        Me._ApiServiceOperationStart = Me.MyAppSettings.ServiceOperationStart
        Me._ApiServiceOperationEnd = Me.MyAppSettings.ServiceOperationEnd
        ' Converts minutes to milliseconds: a setting of 15 gives 900000 ms. Timer.Interval must
        ' be greater than zero, so a setting of 0 makes the assignment to Interval throw.
        Me._ApiServiceIntervall = Me.MyAppSettings.ServiceOperationIntervall * 60000

        Me.MyServiceLog.WriteLine(String.Format("API-Synchronization Intervall={0} Minutes from {1} upto {2}", Me.MyAppSettings.ServiceOperationIntervall, Me._ApiServiceOperationStart, Me._ApiServiceOperationEnd), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
        '- Setup Timer
        Me._ApiSyncTimer = New Timer
        ' The timer is new, so this RemoveHandler has nothing to remove.
        RemoveHandler Me._ApiSyncTimer.Elapsed, AddressOf Me.MyApiSyncTimer_Elapsed
        AddHandler Me._ApiSyncTimer.Elapsed, AddressOf Me.MyApiSyncTimer_Elapsed
        Me._ApiSyncTimer.Interval = Me._ApiServiceIntervall
        ' Setting Enabled to True already starts the timer. The Start call after it does the same
        ' again.
        Me._ApiSyncTimer.Enabled = True
        Me._ApiSyncTimer.Start()
        ' Runs the first sync right away as a task instead of waiting a full interval, so OnStart
        ' returns without waiting for it. The handler never reads sender or e, so passing Nothing
        ' is fine.
        Threading.Tasks.Task.Run(Sub() Me.MyApiSyncTimer_Elapsed(Nothing, Nothing))
    End Sub


    ''' <summary>
    ''' Syncs broker transactions for every account in turn. It is called by the timer and once
    ''' right away from SetupApiSyncTimer.
    ''' </summary>
    Private Sub MyApiSyncTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        ' Written on every call, including ticks outside the window and ticks skipped because a
        ' run is still going.
        Me.MyServiceLog.WriteLine("API-Synchronzation starting", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)

        '- Ausserhalb des Zeitfensters für die Durchführung der API-Synchronisation mit Brokern nichts unternehmen
        If Now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture) >= Me._ApiServiceOperationStart Then
            If Now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture) <= Me._ApiServiceOperationEnd Then
                ' System.Timers.Timer raises Elapsed on thread-pool threads and keeps firing while
                ' a run is still going. This flag makes an overlapping tick skip the sync instead
                ' of starting a second one. It is cleared when the account loop ends, also by an error.
                If Me._ApiSyncAllreadyInAction = False Then
                    Me._ApiSyncAllreadyInAction = True
                    Try
                        Me.MyServiceLog.WriteLine("API-Synchronzation Download Transactions for all Accounts starting.", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                        ' One controller serves every account. GetAccounts fills its Accounts
                        ' list, and its HasError and ErrorMessage are read after each login and
                        ' download.
                        Using objApiController As CfdDataLoaderSys.BusinessLogic.ApiController = New CfdDataLoaderSys.BusinessLogic.ApiController(Me.MyServiceLog, Me.MyAppSettings)
                            '- get Accounts
                            objApiController.GetAccounts()
                            '- process Accounts get Transactions
                            For Each objAccount As CfdDataLoaderSys.BusinessLogic.BO.AccountData In objApiController.Accounts
                                ' An account whose key, user or password is blank after trimming
                                ' is logged and skipped.
                                If objAccount.ApiKey.Trim = "" OrElse objAccount.ApiUser.Trim = "" OrElse objAccount.ApiPassword.Trim = "" Then
                                    Me.MyServiceLog.WriteLine(String.Format("API-Synchronzation Account {0} ({1}) is not configured for API-Access. Account ignored.", objAccount.AccountName, objAccount.AccountDescription), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                                Else
                                    ' Only an ApiServiceActive value of 1 is synced. Any other
                                    ' value is skipped without a log line.
                                    If objAccount.ApiServiceActive = 1 Then
                                        '- do Login
                                        objApiController.DoLogin(objAccount)
                                        ' After a failed login the loop moves on to the next
                                        ' account without calling DoLogout.
                                        If objApiController.HasError = True Then
                                            Me.MyServiceLog.WriteLine(String.Format("API-Synchronzation Account {0} ({1}) API-Login to IG failed. {2}", objAccount.AccountName, objAccount.AccountDescription, objApiController.ErrorMessage), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                                        Else
                                            '- do DownloadTransactions
                                            Me.MyServiceLog.WriteLine(String.Format("API-Synchronzation Account {0} ({1}) API-Download started", objAccount.AccountName, objAccount.AccountDescription), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                                            ' Data is downloaded into the controller. The import
                                            ' below is given the controller itself rather than a
                                            ' file path.
                                            objApiController.DownloadTransactions(objAccount)
                                            Me.MyServiceLog.WriteLine(String.Format("API-Synchronzation Account {0} ({1}) API-Download completed", objAccount.AccountName, objAccount.AccountDescription), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                                            ' HasError is tested only after the "completed" line
                                            ' is logged, so that line also appears for a failed
                                            ' download.
                                            If objApiController.HasError = True Then
                                                Me.MyServiceLog.WriteLine(String.Format("API-Synchronzation Account {0} ({1}) API-Download failed. {2}", objAccount.AccountName, objAccount.AccountDescription, objApiController.ErrorMessage), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                                                '-logout even though we have no data
                                                objApiController.DoLogout()
                                            Else
                                                '- import downloaded Data
                                                Me.MyServiceLog.WriteLine(String.Format("API-Synchronzation Account {0} ({1}) Import to Database started", objAccount.AccountName, objAccount.AccountDescription), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                                                Using objImportApiData As CfdDataLoaderSys.BusinessLogic.ImportAndUploadData = New CfdDataLoaderSys.BusinessLogic.ImportAndUploadData(objApiController, Me.MyServiceLog, Me.MyAppSettings)
                                                    ' The import runs before DoLogout, so the account is
                                                    ' still logged in while its data is imported.
                                                    objImportApiData.DoImportApiData()
                                                End Using
                                                Me.MyServiceLog.WriteLine(String.Format("API-Synchronzation Account {0} ({1}) Import to Database completed", objAccount.AccountName, objAccount.AccountDescription), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)

                                                '- do Logout
                                                objApiController.DoLogout()
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End Using
                    Finally
                        Me._ApiSyncAllreadyInAction = False
                    End Try
                    ' Written only when the loop ends without an exception, because it follows the
                    ' Try block.
                    Me.MyServiceLog.WriteLine("API-Synchronzation Download Transactions for all Accounts completed.", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                End If
            Else
                ' Now is later than the window end. The branch below logs the same text when it is
                ' earlier than the start.
                Me.MyServiceLog.WriteLine("No Activity outside of operational timespann.", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            End If
        Else
            Me.MyServiceLog.WriteLine("No Activity outside of operational timespann.", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
        End If


        ' Also written after a skipped overlap, so such a tick shows only the starting line and
        ' this one.
        Me.MyServiceLog.WriteLine("API-Synchronzation completed", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
    End Sub


#Region "TemplateCode"
    ''' <summary>
    ''' Container created in InitializeComponent and disposed in Dispose. Nothing else in this class
    ''' is added to it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Runs once in Main before ServiceBase.Run. It only creates the container and sets the service
    ''' name, which must match the name the service is installed under. All runtime state is built
    ''' later in OnStart.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    'UserService overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The container is disposed only on an explicit Dispose, not during finalization. The
            ' base Dispose runs in the Finally even if this throws.
            If disposing AndAlso (components IsNot Nothing) Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        ' Holds the single UploadService instance for this process.
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' More than one NT Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object.
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New UploadService}

        ' Blocks and hands control to the Service Control Manager until every service in the array
        ' has stopped.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)

    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Me.ServiceName = "CfdDataService"
    End Sub

#End Region

End Class
