Namespace BusinessLogic.BO
''' <summary>
''' Holds one account's identity, type and API sign-in settings. An instance can be filled from a
''' database row, copied from another instance, or left empty and filled through the setters.
''' </summary>
Public Class AccountData
    Private _AccountID As Integer
    Private _AccountName As String
    Private _AccountDescription As String
    Private _AccountType As String
    Private _ApiKey As String
    Private _ApiUser As String
    Private _ApiPassword As String
    ''' <summary>
    ''' Kept as an Integer flag rather than a Boolean, because the row constructor reads it with
    ''' CInt.
    ''' </summary>
    Private _ApiServiceActive As Integer
    Private _ApiLastSynchronized As Date
    Private _RequestedAction As String

#Region "Properties"
    Public Property AccountID() As Integer
        Get
            Return _AccountID
        End Get
        Set(ByVal value As Integer)
            _AccountID = value
        End Set
    End Property

    Public Property AccountName() As String
        Get
            Return _AccountName
        End Get
        Set(ByVal value As String)
            _AccountName = value
        End Set
    End Property

    Public Property AccountDescription() As String
        Get
            Return _AccountDescription
        End Get
        Set(ByVal value As String)
            _AccountDescription = value
        End Set
    End Property

    Public Property AccountType() As String
        Get
            Return _AccountType
        End Get
        Set(ByVal value As String)
            _AccountType = value
        End Set
    End Property

    ''' <summary>
    ''' The comparison with "DEMO" is exact and case-sensitive, so "Demo" or "demo" gives 0. When
    ''' AccountType is Nothing, VB's string equality treats it as an empty string, so the result is
    ''' 0 and no exception is thrown. The value is 1 or 0 rather than True or False.
    ''' </summary>
    Public ReadOnly Property IsDemoAccount() As Integer
        Get
            If AccountType = "DEMO" Then Return 1 Else Return 0
        End Get
    End Property
    Public Property ApiKey() As String
        Get
            Return _ApiKey
        End Get
        Set(ByVal value As String)
            _ApiKey = value
        End Set
    End Property

    Public Property ApiUser() As String
        Get
            Return _ApiUser
        End Get
        Set(ByVal value As String)
            _ApiUser = value
        End Set
    End Property

    Public Property ApiPassword() As String
        Get
            Return _ApiPassword
        End Get
        Set(ByVal value As String)
            _ApiPassword = value
        End Set
    End Property

    Public Property ApiServiceActive() As Integer
        Get
            Return _ApiServiceActive
        End Get
        Set(ByVal value As Integer)
            _ApiServiceActive = value
        End Set
    End Property

    Public Property ApiLastSynchronized() As Date
        Get
            Return _ApiLastSynchronized
        End Get
        Set(ByVal value As Date)
            _ApiLastSynchronized = value
        End Set
    End Property


    Public Property RequestedAction() As String
        Get
            Return _RequestedAction
        End Get
        Set(ByVal value As String)
            _RequestedAction = value
        End Set
    End Property
#End Region

#Region "ReadOnly Properties"
    ''' <summary>
    ''' Joins the name and description into the text shown in a list. For example, name "Main" with
    ''' description "Live" gives "Main (Live)". A Nothing part is written as empty text, so the
    ''' result can be " ()".
    ''' </summary>
    Public ReadOnly Property DisplayMember() As String
        Get
            Return String.Format("{0} ({1})", AccountName, AccountDescription)
        End Get
    End Property
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Reads each column by its name from the row. A missing column makes DataRow.Item throw an
    ''' ArgumentException. A DBNull value makes CInt, CStr or CDate throw an InvalidCastException.
    ''' The row must therefore hold non-null values in all nine columns.
    ''' </summary>
    Public Sub New(ByVal AccountRow As DataRow)
        AccountID = CInt(AccountRow.Item("AccountID"))
        AccountName = CStr(AccountRow.Item("Account"))
        AccountDescription = CStr(AccountRow.Item("Description"))
        AccountType = CStr(AccountRow.Item("Type"))
        ApiKey = CStr(AccountRow.Item("APIKEY"))
        ApiUser = CStr(AccountRow.Item("APIUSER"))
        ApiPassword = CStr(AccountRow.Item("APIPASSWORD"))
        ApiServiceActive = CInt(AccountRow.Item("APISERVICEACTIVE"))
        ApiLastSynchronized = CDate(AccountRow.Item("APILASTSYNCHRONIZED"))
        ' Not read from the row. Every freshly loaded account starts with "NONE" as its requested
        ' action.
        RequestedAction = "NONE"
    End Sub

    ''' <summary>
    ''' Copies all ten fields, including RequestedAction, from the given instance. Every field is an
    ''' Integer, an immutable String or a Date, so later changes to either object do not reach the
    ''' other. A Nothing argument throws a NullReferenceException on the first read.
    ''' </summary>
    Public Sub New(ByVal AccountObject As AccountData)
        AccountID = AccountObject.AccountID
        AccountName = AccountObject.AccountName
        AccountDescription = AccountObject.AccountDescription
        AccountType = AccountObject.AccountType
        ApiKey = AccountObject.ApiKey
        ApiUser = AccountObject.ApiUser
        ApiPassword = AccountObject.ApiPassword
        ApiServiceActive = AccountObject.ApiServiceActive
        ApiLastSynchronized = AccountObject.ApiLastSynchronized
        RequestedAction = AccountObject.RequestedAction
    End Sub

    ''' <summary>
    ''' Leaves the Integers at 0, the Strings at Nothing and ApiLastSynchronized at Date.MinValue.
    ''' RequestedAction stays Nothing here, not "NONE" as with the row constructor.
    ''' </summary>
    Public Sub New()

    End Sub
#End Region

End Class
End Namespace
