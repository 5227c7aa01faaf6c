Option Strict On
Option Explicit On

Namespace AppController
''' <summary>
''' Holds the process's startup arguments: one constructor reads them from the current command line,
''' the other takes an already split list, and the properties rebuild them as quoted argument
''' strings.
''' </summary>
Public Class ApplicationStartupParams

    Private _EntryPoint As String
    Private _StartupAssemblyName As String
    Private _StartupMode As String
    Private _StartupFileName As String
    Private _ModeParameterExists As Boolean
    Private _FileNameParameterExists As Boolean

    Public ReadOnly Property EntryPoint() As String
        Get
            Return _EntryPoint
        End Get
    End Property

    Public ReadOnly Property StartupAssemblyName() As String
        Get
            Return _StartupAssemblyName
        End Get
    End Property

    Public ReadOnly Property StartupMode() As String
        Get
            Return _StartupMode
        End Get
    End Property

    Public ReadOnly Property StartupFileName() As String
        Get
            Return _StartupFileName
        End Get
    End Property

    Public ReadOnly Property ModeParameterExists() As Boolean
        Get
            Return _ModeParameterExists
        End Get
    End Property

    Public ReadOnly Property FileNameParameterExists() As Boolean
        Get
            Return _FileNameParameterExists
        End Get
    End Property

    'Format: <EntryPoint> <StartupMode> "<StartupFileName>"   
    Public ReadOnly Property ProcessArgumentsForUpdater() As String
        Get
            ' Every part is quoted, so an empty mode or file still yields a "" placeholder
            ' argument and a path with spaces stays one argument.
            Return String.Format("{0} {1} {2}", QuoteString(EntryPoint), QuoteString(StartupMode), QuoteString(StartupFileName))
        End Get
    End Property

    'Format: <StartupMode> "<StartupFileName>"
    Public ReadOnly Property ProcessArgumentsForDesktop() As String
        Get
            Return String.Format("{0} {1}", QuoteString(StartupMode), QuoteString(StartupFileName))
        End Get
    End Property

    Public ReadOnly Property ToString() As String
        Get
            Return String.Format("EP:{0} Assembly:{1} StartMode:{2} ContextFile:{3}", QuoteString(EntryPoint), QuoteString(StartupAssemblyName), QuoteString(StartupMode), QuoteString(StartupFileName))
        End Get
    End Property

    'Constructor
    Public Sub New(ByVal EntryPoint As String)

        _EntryPoint = EntryPoint

        'Get the arguments from the command promt
        Dim argList() As String = Environment.GetCommandLineArgs

        'Get startup mode and filename if exists
        _StartupMode = ""
        _StartupFileName = ""
        _FileNameParameterExists = False
        _ModeParameterExists = False

        ' Element 0 of GetCommandLineArgs is the program's own path, so user arguments start at
        ' index 1; e.g. app.exe IMPORT "c:\a.csv" gives mode IMPORT and file c:\a.csv.
        _StartupAssemblyName = argList(0)

        ' Missing arguments leave mode and file as empty strings with their Exists flags False, so
        ' callers should test the flags rather than the values.
        If argList.Length >= 2 Then
            'Get the startup mode
            _StartupMode = argList(1)
            _ModeParameterExists = True
        End If

        If argList.Length >= 3 Then
            'Get the startup -file
            _StartupFileName = argList(2)
            _FileNameParameterExists = True
        End If

        'Tide
        argList = Nothing

    End Sub

    'Constructor
    Public Sub New(ByVal ArgumentsList() As String)

        ' Expects at least four elements in the order assembly, entry point, mode, file; fewer
        ' throws IndexOutOfRangeException, and both Exists flags stay False here even when values
        ' are present.
        _StartupAssemblyName = ArgumentsList(0)
        _EntryPoint = ArgumentsList(1)
        _StartupMode = ArgumentsList(2)
        _StartupFileName = ArgumentsList(3)

    End Sub

    ' Quote the string.
    Private Function QuoteString(ByVal Input As String) As String
        ' Chr(34) is the double-quote character, wrapped around Input as it stands.
        Return String.Format("{0}{1}{2}", Chr(34), Input, Chr(34))
    End Function

End Class
End Namespace
