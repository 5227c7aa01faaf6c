Imports System.IO
Namespace BusinessLogic.BO
''' <summary>
''' Holds the input file name and the key derived from it. It also holds error code and message
''' fields and the exchange details for one instrument: mapping ID, instrument, exchange, index and
''' regular session start and end.
''' </summary>
Public Class TradingViewMapping
    Private _TradingViewInputFileName As String
    Private _TradingViewMappingKey As String
    Private _TradingViewPreparedFileName As String
    Private _TradingViewErrorCode As Integer
    Private _TradingViewErrorMessage As String

    Private _TradingViewMappingID As Integer
    Private _TradingViewInstrumentName As String
    Private _TradingViewStockExchange As String
    Private _TradingViewIndexName As String
    Private _TradingViewRegularTimeStart As String
    Private _TradingViewRegularTimeEnd As String
    ''' <summary>
    ''' Starts as False. The only constructor sets it to True as its last step, after every other
    ''' field has been given a value.
    ''' </summary>
    Private _IsTradingViewInitialized As Boolean = False



#Region "Properties"
    ''' <summary>
    ''' Read-only. It is the constructor's argument exactly as passed, full path and extension
    ''' included.
    ''' </summary>
    Public ReadOnly Property TradingViewInputFileName As String
        Get
            Return _TradingViewInputFileName
        End Get
    End Property

    ''' <summary>
    ''' Starts as the file name without its folder and extension. Unlike the input file name it can
    ''' be replaced later, and the two are then no longer linked.
    ''' </summary>
    Public Property TradingViewMappingKey As String
        Get
            Return _TradingViewMappingKey
        End Get
        Set(ByVal value As String)
            _TradingViewMappingKey = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only. In this class only the constructor assigns it, setting it to an empty string.
    ''' </summary>
    Public ReadOnly Property TradingViewPreparedFileName As String
        Get
            Return _TradingViewPreparedFileName
        End Get
    End Property

    ''' <summary>
    ''' Set to 0 by the constructor, with an empty error message. Both remain settable afterwards.
    ''' </summary>
    Public Property TradingViewErrorCode As Integer
        Get
            Return _TradingViewErrorCode
        End Get
        Set(value As Integer)
            _TradingViewErrorCode = value
        End Set
    End Property

    Public Property TradingViewErrorMessage As String
        Get
            Return _TradingViewErrorMessage
        End Get
        Set(value As String)
            _TradingViewErrorMessage = value
        End Set
    End Property

    ''' <summary>
    ''' Reset to 0 by ClearExchangValues together with the other exchange fields.
    ''' </summary>
    Public Property TradingViewMappingID As Integer
        Get
            Return _TradingViewMappingID
        End Get
        Set(ByVal value As Integer)
            _TradingViewMappingID = value
        End Set
    End Property

    Public Property TradingViewInstrumentName As String
        Get
            Return _TradingViewInstrumentName
        End Get
        Set(ByVal value As String)
            _TradingViewInstrumentName = value
        End Set
    End Property

    Public Property TradingViewStockExchange As String
        Get
            Return _TradingViewStockExchange
        End Get
        Set(ByVal value As String)
            _TradingViewStockExchange = value
        End Set
    End Property

    Public Property TradingViewIndexName As String
        Get
            Return _TradingViewIndexName
        End Get
        Set(ByVal value As String)
            _TradingViewIndexName = value
        End Set
    End Property

    Public Property TradingViewRegularTimeStart As String
        Get
            Return _TradingViewRegularTimeStart
        End Get
        Set(ByVal value As String)
            _TradingViewRegularTimeStart = value
        End Set
    End Property

    Public Property TradingViewRegularTimeEnd As String
        Get
            Return _TradingViewRegularTimeEnd
        End Get
        Set(ByVal value As String)
            _TradingViewRegularTimeEnd = value
        End Set
    End Property

#End Region

#Region "ReadOnly Properties"

    Public ReadOnly Property IsTradingViewInitialized As Boolean
        Get
            Return _IsTradingViewInitialized
        End Get
    End Property

#End Region


#Region "Constructors"
    ''' <summary>
    ''' Derives the key from the input file name. For example, a MappingKey of "C:\data\DAX.csv"
    ''' stores "C:\data\DAX.csv" as the input file name and "DAX" as the key. The flag is set last,
    ''' so every field is filled before IsTradingViewInitialized reads True.
    ''' </summary>
    Public Sub New(ByVal MappingKey As String)
        _TradingViewInputFileName = MappingKey
        _TradingViewMappingKey = Path.GetFileNameWithoutExtension(MappingKey)
        _TradingViewPreparedFileName = ""
        ' Sets the exchange fields to empty strings and 0 rather than leaving the strings at
        ' Nothing, so callers can read them without null checks.
        ClearExchangValues()
        _TradingViewErrorCode = 0
        _TradingViewErrorMessage = ""
        _IsTradingViewInitialized = True
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Resets only the six exchange-detail fields. The key, both file names, the error code and
    ''' message, and the initialized flag are left unchanged, so one instance can be cleared and
    ''' filled again for another lookup.
    ''' </summary>
    Public Sub ClearExchangValues()
        _TradingViewMappingID = 0
        _TradingViewInstrumentName = ""
        _TradingViewStockExchange = ""
        _TradingViewIndexName = ""
        _TradingViewRegularTimeStart = ""
        _TradingViewRegularTimeEnd = ""
    End Sub
#End Region


End Class
End Namespace
