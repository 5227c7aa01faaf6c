Imports CfdDataLoaderSys.AppController
Imports System.IO
Imports System.ServiceProcess

Namespace BusinessLogic
    ''' <summary>
    ''' Stops and restarts the desktop program and the Windows service around other work.
    ''' StopCfdDataService records whether the service was running, so StartCfdDataService(True) can
    ''' restore that state afterwards.
    ''' </summary>
    Public Class ProcessController

#Region " Property Variables "
        Private _MyAppLog As ApplicationTraceListener
        Private _MyAppPath As ApplicationPfade
        Private _MyAppExecutingPath As String
        Private _ServiceWasStarted As Boolean
        Private _DesktopApplicationStartInfo As ProcessStartInfo
#End Region


#Region " Constructors "
        Public Sub New(ByVal AppPfade As ApplicationPfade, ByVal AppTraceListener As ApplicationTraceListener)
            _MyAppPath = AppPfade
            _MyAppLog = AppTraceListener
        End Sub
#End Region

#Region " Public Properties "
        Public ReadOnly Property DesktopApplicationStartInfo As ProcessStartInfo
            Get
                Return _DesktopApplicationStartInfo
            End Get
        End Property

#End Region

#Region " Public Functions "

        ''' <summary>
        ''' Acts only when exactly one process named CfdDataLoader is running; with none or several
        ''' it does nothing. Its StartInfo and main module path are captured before it is closed.
        ''' </summary>
        Public Sub ShutdownDesktopApplication()
            Dim isProcesses() As Process = Process.GetProcessesByName("CfdDataLoader")
            If isProcesses.Count = 1 Then
                ' there is 1 Process running
                _DesktopApplicationStartInfo = isProcesses(0).StartInfo
                _MyAppExecutingPath = isProcesses(0).MainModule.FileName

                ' CloseMainWindow only asks the window to close and returns without waiting for
                ' exit. If it returns False, for example when there is no main window, the process
                ' is killed.
                If isProcesses(0).CloseMainWindow Then
                    _MyAppLog.WriteLine("Desktop Application shutdown completed", Reflection.MethodBase.GetCurrentMethod.Name.ToString)
                Else
                    ' sollte das Schließen des Hauptfensters nicht möglich sein, kann die Anwendung auch over Kill beendet werden.
                    isProcesses(0).Kill()
                    _MyAppLog.WriteLine("Desktop Application forced shutdown completed", Reflection.MethodBase.GetCurrentMethod.Name.ToString)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Starts CfdDataLoader.exe from the installation path, using the arguments from the
        ''' startup parameters. It does not depend on ShutdownDesktopApplication having run.
        ''' </summary>
        Public Sub StartupDesktopApplication(ByVal MyStartupParams As ApplicationStartupParams)

            Dim myProcessInfo As New ProcessStartInfo
            myProcessInfo.FileName = Path.Combine(_MyAppPath.InstallationPath, "CfdDataLoader.exe")
            myProcessInfo.Arguments = MyStartupParams.ProcessArgumentsForDesktop
            Process.Start(myProcessInfo)
            _MyAppLog.WriteLine("Desktop Application restarted", Reflection.MethodBase.GetCurrentMethod.Name.ToString)
        End Sub
        Public Sub StopCfdDataService()
            Dim mySvc As New CfdDataServiceController(_MyAppLog)

            ' The status must be read before StopService; after stopping, it would no longer show
            ' Running.
            If mySvc.ServiceStatusEnum = ServiceProcess.ServiceControllerStatus.Running Then
                _ServiceWasStarted = True
            Else
                _ServiceWasStarted = False
            End If
            mySvc.StopService()
        End Sub
        ''' <summary>
        ''' Example: if the service was stopped when StopCfdDataService ran,
        ''' StartCfdDataService(True) leaves it stopped. Without an earlier Stop call on this
        ''' instance, the flag is False and nothing starts.
        ''' </summary>
        Public Sub StartCfdDataService(ByVal CheckPreviousStatus As Boolean)
            If CheckPreviousStatus Then
                ' if only the previous status is runnning, the service will be restarted
                If _ServiceWasStarted Then
                    Dim mySvc As New CfdDataServiceController(_MyAppLog)
                    mySvc.StartService()
                End If
            Else
                ' if server was started by the parameter CSV or TAN it will be forced started explicitly
                Dim myDesktopLauncherSvc As New CfdDataServiceController(_MyAppLog)
                myDesktopLauncherSvc.StartService()
            End If
        End Sub

#End Region

    End Class
End Namespace
