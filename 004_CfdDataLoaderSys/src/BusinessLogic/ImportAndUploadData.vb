Imports CfdDataLoaderSys.AppController
Imports CfdDataLoaderSys.BusinessLogic.BO

Namespace BusinessLogic
    ''' <summary>
    ''' Each public operation opens its own ConnectionController through Connect and releases it
    ''' through Disconnect, so a controller lives only for one operation. Results are reported
    ''' through HasError and NewActivityQueueID rather than return values. The file-path constructor
    ''' serves the CSV imports and the mapping methods, and the ApiController constructor serves
    ''' DoImportApiData.
    ''' </summary>
    Public Class ImportAndUploadData
        Implements IDisposable

#Region " Property Variables "
        ''' <summary>
        ''' Set only by the second constructor; DoImportApiData and UploadTransactions read the
        ''' current account and IG_Transactions from it.
        ''' </summary>
        Private _MyApiController As ApiController
        Private _MyAppLog As ApplicationTraceListener
        Private _MyAppSettings As ApplicationSettings

        ''' <summary>
        ''' The validators, CsvParser, the TradingViewMapping object and DeleteUploadedFile all read
        ''' this path.
        ''' </summary>
        Private _ImportedFileFullPath As String

        Private _MyEs As EncryptionServices
        ''' <summary>
        ''' Created by Connect and set back to Nothing by Disconnect, so between operations it is
        ''' normally Nothing; it survives only on paths where a connection attempt failed and
        ''' Disconnect was not called.
        ''' </summary>
        Private _DbCtrl As ConnectionController

        ''' <summary>
        ''' Copied from ConnectionController.HasError after each database step and also set by
        ''' upload failures. Nothing in this class sets it back to False after the constructor, so
        ''' once True it stays True for later calls on the same instance.
        ''' </summary>
        Private _HasError As Boolean
        ''' <summary>
        ''' Returned by GetActivityID. Every uploaded row is tagged with it, and it is passed to the
        ''' server-side import, so it must be set before any upload.
        ''' </summary>
        Private _NewActivityQueueID As Integer
        Private _EmailAddress As String
        Private _AuthenticationToken As String

        Private _DeleteFileAfterUpload As Boolean
        ''' <summary>
        ''' Raw value from ConnectionController.GetAccountLock; IsAccountLocked treats 0 as
        ''' unlocked.
        ''' </summary>
        Private _IsAccountLocked As Integer

        Private _TradingViewMappingBo As TradingViewMapping

#End Region

#Region " Constructors "
        ''' <summary>
        ''' Decrypts the stored user email and authentication token once, so every later database
        ''' call gets plain values; the EncryptionServices instance is released right after.
        ''' </summary>
        Public Sub New(ByVal ImportedFileFullPath As String, ByVal AppTraceListener As ApplicationTraceListener, ByVal AppSettings As ApplicationSettings)
            _ImportedFileFullPath = ImportedFileFullPath
            _MyApiController = Nothing
            _MyAppLog = AppTraceListener
            _MyAppSettings = AppSettings
            _NewActivityQueueID = 0
            _HasError = False
            _DeleteFileAfterUpload = True

            _MyEs = New EncryptionServices("ENCRYPTION_KEY_PLACEHOLDER")
            _EmailAddress = _MyEs.DecryptData(_MyAppSettings.UserEmailAddress)
            _AuthenticationToken = _MyEs.DecryptData(_MyAppSettings.AuthenticationToken)
            _MyEs = Nothing
        End Sub
        ''' <summary>
        ''' Used for the API import; no CSV path is set here, unlike the file-path constructor.
        ''' </summary>
        Public Sub New(ByVal ApiCtrl As ApiController, ByVal AppTraceListener As ApplicationTraceListener, ByVal AppSettings As ApplicationSettings)
            _ImportedFileFullPath = ""
            _MyApiController = ApiCtrl
            _MyAppLog = AppTraceListener
            _MyAppSettings = AppSettings
            _NewActivityQueueID = 0
            _HasError = False
            _DeleteFileAfterUpload = True

            _MyEs = New EncryptionServices("ENCRYPTION_KEY_PLACEHOLDER")
            _EmailAddress = _MyEs.DecryptData(_MyAppSettings.UserEmailAddress)
            _AuthenticationToken = _MyEs.DecryptData(_MyAppSettings.AuthenticationToken)
            _MyEs = Nothing
        End Sub
#End Region

#Region " Public Properties "
        Public ReadOnly Property IsConnected As Boolean
            Get
                ' Checks for Nothing first because Disconnect clears _DbCtrl; after any public
                ' operation that reaches Disconnect this returns False.
                Return Not IsNothing(_DbCtrl) AndAlso _DbCtrl.isConnected
            End Get
        End Property
        Public ReadOnly Property HasError As Boolean
            Get
                Return _HasError
            End Get
        End Property
        Public ReadOnly Property NewActivityQueueID As Integer
            Get
                Return _NewActivityQueueID
            End Get
        End Property
        Public Property EmailAddress As String
            Get
                Return _EmailAddress
            End Get
            Set(value As String)
                _EmailAddress = value
            End Set
        End Property
        Public ReadOnly Property AuthenticationToken As String
            Get
                Return _AuthenticationToken
            End Get
        End Property
        Public Property DeleteFileAfterUpload As Boolean
            Get
                Return _DeleteFileAfterUpload
            End Get
            Set(value As Boolean)
                _DeleteFileAfterUpload = value
            End Set
        End Property

        ''' <summary>
        ''' In VB, comparing an Integer with Nothing compares it with 0. So 0 gives False, and any
        ''' other value, for example 1 or -1, gives True.
        ''' </summary>
        Public ReadOnly Property IsAccountLocked As Boolean
            Get
                If _IsAccountLocked = Nothing Then
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property
        ''' <summary>
        ''' Created on first access from the imported file path and then cached.
        ''' GetTradingViewMapping and InsertOrUpdateTradingViewMapping pass this instance to the
        ''' database and replace it with the returned object.
        ''' </summary>
        Public ReadOnly Property TradingViewMappingBo As TradingViewMapping
            Get
                If IsNothing(_TradingViewMappingBo) Then
                    _TradingViewMappingBo = New TradingViewMapping(_ImportedFileFullPath)
                End If
                Return _TradingViewMappingBo
            End Get
        End Property
#End Region

#Region " Public Functions "

        ''' <summary>
        ''' The order is: validate the file name, connect, read the lock, lock the account as
        ''' "IMPORT-CSV", register an activity for the parsed row count, parse into insert
        ''' statements, send them, run DoImportDirect, unlock, disconnect, log, and optionally
        ''' delete the file. An invalid file name does nothing and leaves HasError unchanged.
        ''' </summary>
        Public Sub DoImportTransactionsCsvFile()
            Dim myFnParse As New TransactionsFileNameValidator(_MyAppLog, _ImportedFileFullPath)

            If myFnParse.isFileValid Then
                Connect()
                If _DbCtrl.isConnected Then

                    ' The lock is read and then set in two separate calls on the same connection.
                    ' A lock found engaged aborts before any activity is registered.
                    GetAccountLock(_EmailAddress, _AuthenticationToken, myFnParse.AccountName)
                    If IsAccountLocked = False Then

                        LockAccount(_EmailAddress, _AuthenticationToken, myFnParse.AccountName, "IMPORT-CSV")

                        _NewActivityQueueID = _DbCtrl.GetActivityID(_EmailAddress, _AuthenticationToken, myFnParse.FileFullPath, myFnParse.AccountName, myFnParse.ParsedRowCount)
                        _HasError = _DbCtrl.HasError
                        ' Parsing runs even if GetActivityID reported an error; only the upload
                        ' and the import below are skipped in that case.
                        Dim myCsvParser As New CsvParser(myFnParse.FileFullPath, myFnParse.AccountName, "", _MyAppLog)
                        myCsvParser.ParseTransactionsIntoDatabase(_NewActivityQueueID)

                        ' Each step is guarded separately, so a failed upload also skips
                        ' DoImportDirect. _HasError is refreshed from the controller after the
                        ' import.
                        If HasError = False Then UploadToSqlServer(myCsvParser.InsertStatements)
                        If HasError = False Then
                            _DbCtrl.DoImportDirect(_NewActivityQueueID)
                            _HasError = _DbCtrl.HasError
                        End If

                        ' This call is not guarded by HasError, so the lock is released after
                        ' failed uploads too. It must come before Disconnect because UnlockAccount
                        ' needs an open connection.
                        UnlockAccount(_EmailAddress, _AuthenticationToken, myFnParse.AccountName)

                        Disconnect()
                        If HasError = False Then
                            _MyAppLog.WriteLine(String.Format("{0} Transactions inserted to database.  ActivityQueueID {1}", myFnParse.ParsedRowCount, NewActivityQueueID), Reflection.MethodBase.GetCurrentMethod.Name.ToString)
                            ' The file is removed only after a successful import and after the
                            ' connection is closed.
                            If DeleteFileAfterUpload Then
                                DeleteUploadedFile()
                            End If
                        Else
                            _MyAppLog.WriteLine("Upload failed.", Reflection.MethodBase.GetCurrentMethod.Name.ToString)
                        End If
                    Else
                        ' No lock was taken on this path, so the connection is closed without
                        ' unlocking.
                        _MyAppLog.WriteLine("Upload not possible. UploadLock engaged.", Reflection.MethodBase.GetCurrentMethod.Name.ToString)
                        _HasError = True
                        Disconnect()
                    End If
                Else
                    ' Disconnect is not called on this path, so _DbCtrl stays until the next
                    ' Connect reuses it or Dispose frees it.
                    _MyAppLog.WriteLine("Upload not possible. SQL-Connection failed", Reflection.MethodBase.GetCurrentMethod.Name.ToString)
                    _HasError = True
                End If
            End If

        End Sub
        ''' <summary>
        ''' Same shape as the transaction import, but keyed by instrument name, with no account
        ''' lock, and with DoImportChartData as the server-side step.
        ''' </summary>
        Public Sub DoImportChartDataCsvFile()
            Dim myFnParse As New ChartDataFileNameValidator(_MyAppLog, _ImportedFileFullPath)
            If myFnParse.isFileValid Then
                Connect()
                If _DbCtrl.isConnected Then
                    _NewActivityQueueID = _DbCtrl.GetActivityID(_EmailAddress, _AuthenticationToken, myFnParse.FileFullPath, myFnParse.InstrumentName, myFnParse.ParsedRowCount)
                    _HasError = _DbCtrl.HasError

                    Dim myCsvParser As New CsvParser(myFnParse.FileFullPath, "", myFnParse.InstrumentName, _MyAppLog)
                    myCsvParser.ParseChartDataIntoDatabase(_NewActivityQueueID)

                    If HasError = False Then UploadToSqlServer(myCsvParser.InsertStatements)
                    If HasError = False Then
                        _DbCtrl.DoImportChartData(_NewActivityQueueID)
                        _HasError = _DbCtrl.HasError
                    End If

                    Disconnect()

                    If HasError = False Then
                        ' The logged count is the number of insert statements the parser produced,
                        ' not the validator's ParsedRowCount.
                        _MyAppLog.WriteLine(String.Format("{0} ChartDataRows going to be inserted to database for Instrument {2}.  ActivityQueueID {1}", myCsvParser.InsertStatements.Count, NewActivityQueueID, myFnParse.InstrumentName), Reflection.MethodBase.GetCurrentMethod.Name.ToString)
                        If DeleteFileAfterUpload Then
                            DeleteUploadedFile()
                        End If
                    Else
                        _MyAppLog.WriteLine("Upload not possible. File validation failed", Reflection.MethodBase.GetCurrentMethod.Name.ToString)
                    End If
                Else
                    _MyAppLog.WriteLine("Upload not possible. SQL-Connection failed", Reflection.MethodBase.GetCurrentMethod.Name.ToString)
                    _HasError = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' Rows come from _MyApiController.IG_Transactions instead of a file. The activity is
        ''' registered with the source label "SERVICE/IG-API" and that collection's count, and the
        ''' lock label is "IMPORT-API". Requires the ApiController constructor.
        ''' </summary>
        Public Sub DoImportApiData()

            Connect()
            If _DbCtrl.isConnected Then

                GetAccountLock(_EmailAddress, _AuthenticationToken, _MyApiController.CurrentAccount.AccountName)
                If IsAccountLocked = False Then

                    LockAccount(_EmailAddress, _AuthenticationToken, _MyApiController.CurrentAccount.AccountName, "IMPORT-API")

                    _NewActivityQueueID = _DbCtrl.GetActivityID(_EmailAddress, _AuthenticationToken, "SERVICE/IG-API", _MyApiController.CurrentAccount.AccountName, _MyApiController.IG_Transactions.Count)
                    _HasError = _DbCtrl.HasError

                    If HasError = False Then UploadTransactions()
                    If HasError = False Then
                        _DbCtrl.DoImportDirect(_NewActivityQueueID)
                        _HasError = _DbCtrl.HasError
                    End If

                    UnlockAccount(_EmailAddress, _AuthenticationToken, _MyApiController.CurrentAccount.AccountName)

                    Disconnect()
                    If HasError = False Then
                        _MyAppLog.WriteLine(String.Format("{0} Transactions inserted to database.  ActivityQueueID {1}", _MyApiController.IG_Transactions.Count, NewActivityQueueID), "Upload-API")
                        If DeleteFileAfterUpload Then
                            DeleteUploadedFile()
                        End If
                    Else
                        _MyAppLog.WriteLine("Upload failed.", "Upload-API")
                    End If
                Else
                    _MyAppLog.WriteLine("Upload not possible. UploadLock engaged.", "Upload-API")
                    _HasError = True
                    Disconnect()
                End If
            Else
                _MyAppLog.WriteLine("Upload not possible. SQL-Connection failed", "Upload-API")
                _HasError = True
            End If
        End Sub
        ''' <summary>
        ''' Returns False when the file name fails validation or the connection fails, because the
        ''' result is never assigned on those paths. The mapping is looked up by the file name
        ''' without extension, e.g. "ABC.csv" gives "ABC".
        ''' </summary>
        Public Function CheckExistMapping() As Boolean
            Dim myFnParse As New ChartDataFileNameValidator(_MyAppLog, _ImportedFileFullPath)
            If myFnParse.isFileValid Then
                Connect()
                If _DbCtrl.isConnected Then
                    CheckExistMapping = _DbCtrl.CheckExistTradingViewMapping(System.IO.Path.GetFileNameWithoutExtension(_ImportedFileFullPath))
                End If
                ' Runs whether or not the connection succeeded, so the controller is disposed and
                ' cleared on both paths.
                Disconnect()
            End If
        End Function
        Public Sub GetTradingViewMapping()
            Connect()
            If _DbCtrl.isConnected Then
                ' Going through the property guarantees a mapping object exists before the call.
                ' If the connection fails, the field keeps that object unchanged.
                _TradingViewMappingBo = _DbCtrl.GetTradingViewMapping(TradingViewMappingBo)
            End If
            Disconnect()
        End Sub
        Public Sub InsertOrUpdateTradingViewMapping()
            Connect()
            If _DbCtrl.isConnected Then
                _TradingViewMappingBo = _DbCtrl.InsertOrUpdateTradingViewMapping(TradingViewMappingBo)
            End If
            Disconnect()
        End Sub
#End Region

#Region " Private Functions "
        ''' <summary>
        ''' Reuses a leftover controller if one exists, otherwise creates one; ConnectToSqlServer is
        ''' called every time.
        ''' </summary>
        Private Sub Connect()
            If IsNothing(_DbCtrl) Then
                _DbCtrl = New ConnectionController(_MyAppLog, _MyAppSettings)
            End If
            _DbCtrl.ConnectToSqlServer()
        End Sub
        ''' <summary>
        ''' Must follow a Connect call, since _DbCtrl is used without a Nothing check. Clearing the
        ''' field makes IsConnected False and forces a fresh controller next time.
        ''' </summary>
        Private Sub Disconnect()
            _DbCtrl.DisconnectFromSqlServer()
            _DbCtrl.Dispose()
            _DbCtrl = Nothing
        End Sub
        ''' <summary>
        ''' Errors are logged, not rethrown, and do not set HasError. A file that no longer exists
        ''' is skipped silently.
        ''' </summary>
        Public Sub DeleteUploadedFile()
            Try
                If System.IO.File.Exists(_ImportedFileFullPath) Then
                    System.IO.File.Delete(_ImportedFileFullPath)
                    _MyAppLog.WriteLine(String.Format("Csv-File {0} deleted", _ImportedFileFullPath), Reflection.MethodBase.GetCurrentMethod.Name.ToString)
                End If
            Catch ex As Exception
                _MyAppLog.WriteLine(String.Format("Failed to delete Csv-File: {0}", ex.Message), Reflection.MethodBase.GetCurrentMethod.Name.ToString)
            End Try
        End Sub
        ''' <summary>
        ''' The first statement that throws ends the loop: statements before it have already been
        ''' sent, later ones are not sent, and HasError is set so the import step is skipped.
        ''' </summary>
        Private Sub UploadToSqlServer(ByVal InsertStatements As List(Of String))
            Try
                For Each SQL As String In InsertStatements
                    _DbCtrl.InsertRow(SQL)
                Next
            Catch ex As Exception
                _MyAppLog.WriteLine(String.Format("Failed to upload transactions. {0}", ex.Message), Reflection.MethodBase.GetCurrentMethod.Name.ToString)
                _HasError = True
            End Try
        End Sub
        ''' <summary>
        ''' Each transaction builds its own insert text from the current activity ID and account
        ''' name, so _NewActivityQueueID must be set first.
        ''' </summary>
        Private Sub UploadTransactions()
            Try
                For Each Transaction As IG_Transaction In _MyApiController.IG_Transactions
                    _DbCtrl.InsertRow(Transaction.InsertStatement(_NewActivityQueueID, _MyApiController.CurrentAccount.AccountName))
                Next
            Catch ex As Exception
                _MyAppLog.WriteLine(String.Format("Failed to upload transactions. {0}", ex.Message), "Upload-API")
                _HasError = True
            End Try
        End Sub

        ''' <summary>
        ''' Queries only while connected; otherwise _IsAccountLocked keeps its previous value.
        ''' </summary>
        Public Sub GetAccountLock(ByVal UserEmailAddress As String, ByVal AuthenticationToken As String, ByVal AccountName As String)
            If _DbCtrl.isConnected Then
                _IsAccountLocked = _DbCtrl.GetAccountLock(UserEmailAddress, AuthenticationToken, AccountName)
            End If
        End Sub
        ''' <summary>
        ''' Writes lock flag 1 with a label naming the locking import; UnlockAccount writes 0 with
        ''' an empty label.
        ''' </summary>
        Public Sub LockAccount(ByVal UserEmailAddress As String, ByVal AuthenticationToken As String, ByVal AccountName As String, ByVal NewAccountLockedBy As String)
            If _DbCtrl.isConnected Then
                _DbCtrl.UpdateAccountLock(UserEmailAddress, AuthenticationToken, AccountName, 1, NewAccountLockedBy)
            End If
        End Sub
        Public Sub UnlockAccount(ByVal UserEmailAddress As String, ByVal AuthenticationToken As String, ByVal AccountName As String)
            If _DbCtrl.isConnected Then
                _DbCtrl.UpdateAccountLock(UserEmailAddress, AuthenticationToken, AccountName, 0, "")
            End If
        End Sub
#End Region

#Region "Hauptteil"
        Private disposedValue As Boolean ' Dient zur Erkennung redundanter Aufrufe.

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' The disposedValue guard makes repeated Dispose calls do nothing.
            If Not Me.disposedValue Then
                If disposing Then
                    ' Andere Komponenten freigeben, wenn explizit aufgerufen
                    If Not IsNothing(_DbCtrl) Then
                        _DbCtrl.Dispose()
                        _DbCtrl = Nothing
                    End If
                    ' Reset so a disposed instance reports no activity.
                    _NewActivityQueueID = 0
                End If
            End If
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
        End Sub
#End Region
    End Class
End Namespace
