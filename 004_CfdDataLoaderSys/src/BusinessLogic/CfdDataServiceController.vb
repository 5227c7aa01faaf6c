Imports System.ServiceProcess

Namespace BusinessLogic
''' <summary>
''' Looks up the Windows service named "CfdDataService" on the local machine. It reports the
''' service's status and start type and starts or stops it, writing failures to the application log.
''' </summary>
Public Class CfdDataServiceController
    ''' <summary>
    ''' Cached handle to the service. Nothing means either that no lookup has run since the last
    ''' refresh or that the last lookup found no single match.
    ''' </summary>
    Private _CfdDataServiceObject As ServiceController
    Private _IsServiceInstalled As Boolean
    ''' <summary>
    ''' Used only when starting or stopping the service fails.
    ''' </summary>
    Private _MyAppLog As CfdDataLoaderSys.AppController.ApplicationTraceListener

#Region "Properties"
    ''' <summary>
    ''' Lists every service, then keeps those whose name equals "CfdDataService" exactly, case
    ''' included. The handle is cached only when there is exactly one match. With zero matches the
    ''' field stays Nothing, so the full enumeration runs again on every later read.
    ''' </summary>
    Private ReadOnly Property CfdDataServiceObject As ServiceController
        Get
            If IsNothing(_CfdDataServiceObject) Then
                Dim AllServices As ServiceController() = {}
                Try
                    AllServices = ServiceController.GetServices()
                Catch ex As NotImplementedException
                    ' No service control manager on this platform (Mono): the service counts as not installed.
                End Try
                Dim CfdDataServices As List(Of ServiceController) = (From s As ServiceController In AllServices
                                                                 Where s.ServiceName = "CfdDataService"
                                                                 Select s).ToList
                If CfdDataServices.Count = 1 Then
                    _CfdDataServiceObject = CfdDataServices(0)
                End If
            End If
            Return _CfdDataServiceObject
        End Get
    End Property

    ' In a member of its own, asked only for an installed service: Mono's ServiceController has no StartType.
    Private ReadOnly Property CfdDataServiceStartMode As ServiceStartMode
        Get
            Return Me.CfdDataServiceObject.StartType
        End Get
    End Property
#End Region

#Region "ReadOnly Properties"
    ''' <summary>
    ''' Reading this property runs the lookup when the cache is empty, so the properties below can
    ''' then use the field directly.
    ''' </summary>
    Public ReadOnly Property IsServiceInstalled As Boolean
        Get
            Return Not IsNothing(CfdDataServiceObject)
        End Get
    End Property

    Public ReadOnly Property ServiceStatus As String
        Get
            If IsServiceInstalled Then
                ' Reads the field filled by the IsServiceInstalled call just above.
                ' ServiceController caches its status after the first read, so a kept handle can
                ' report an old state until RefreshServiceInfo drops it.
                Return _CfdDataServiceObject.Status.ToString
            Else
                Return "Service is not installed."
            End If
        End Get
    End Property

    Public ReadOnly Property ServiceStatusEnum As ServiceControllerStatus
        Get
            If IsServiceInstalled Then
                Return _CfdDataServiceObject.Status
            Else
                ' A missing service is reported as Stopped. This value alone therefore cannot tell
                ' "not installed" apart from "installed but stopped"; use IsServiceInstalled for
                ' that.
                Return ServiceControllerStatus.Stopped
            End If
        End Get
    End Property

    Public ReadOnly Property ServiceStartType As String
        Get
            If IsServiceInstalled Then
                Return CfdDataServiceStartMode.ToString
            Else
                Return "Service is not installed."
            End If
        End Get
    End Property
#End Region


#Region "Constructors"

    Public Sub New(ByVal ApplicationLog As CfdDataLoaderSys.AppController.ApplicationTraceListener)
        _MyAppLog = ApplicationLog
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Drops the cached handle first, so the checks below see the service's current state. Nothing
    ''' is done when the service is not installed, is disabled, or is already running. Start only
    ''' sends the request and does not wait for the Running state. A failure is logged rather than
    ''' thrown.
    ''' </summary>
    Public Sub StartService()
        RefreshServiceInfo()
        ' The order of these conditions matters. AndAlso stops at IsServiceInstalled, so neither
        ' the start mode nor Status is read from a Nothing handle.
        If Me.IsServiceInstalled AndAlso
                CfdDataServiceStartMode <> ServiceStartMode.Disabled AndAlso
                Me.CfdDataServiceObject.Status <> ServiceControllerStatus.Running Then
            Try
                Me.CfdDataServiceObject.Start()
            Catch ex As Exception
                _MyAppLog.WriteLine(String.Format("CfdDataService Start failed. {0}", ex.Message), System.Reflection.MethodBase.GetCurrentMethod.Name.ToString)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Works like StartService, but Stop is sent for any status other than Stopped, including
    ''' StartPending and Paused. It returns without waiting for the service to stop.
    ''' </summary>
    Public Sub StopService()
        RefreshServiceInfo()
        If Me.IsServiceInstalled AndAlso
            CfdDataServiceStartMode <> ServiceStartMode.Disabled AndAlso
            Me.CfdDataServiceObject.Status <> ServiceControllerStatus.Stopped Then
            Try
                Me.CfdDataServiceObject.Stop()
            Catch ex As Exception
                _MyAppLog.WriteLine(String.Format("CfdDataService Stop failed. {0}", ex.Message), System.Reflection.MethodBase.GetCurrentMethod.Name.ToString)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Clears only the cache. The next read of any property enumerates the services again.
    ''' </summary>
    Public Sub RefreshServiceInfo()
        _CfdDataServiceObject = Nothing
    End Sub

#End Region

End Class
End Namespace
