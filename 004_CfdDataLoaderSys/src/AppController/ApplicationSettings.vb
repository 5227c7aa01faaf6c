' Holds user settings in a versioned XML file: log level and retention, a sound switch, database
' and service values, and window location, state and size for each form context. The constructor
' loads the file through LoadApplicationSettings, which first writes a default file when none
' exists and rewrites older layouts as version 1.8. SaveApplicationSettings copies the live window
' values into the entry of the current Context, flattens everything into typed SettingObject rows
' and writes them in App, Log, Form and DB groups. Six observed setters stay silent during a
' start-up countdown; afterwards each real change raises PropertyChanged and can trigger a save.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Xml

Namespace AppController
''' <summary>
''' Besides the settings themselves, the class reports changes through INotifyPropertyChanged and
''' per-property error texts through IDataErrorInfo. Error texts come only from SetError, and an
''' observed setter drops the text for its own property whenever that property is assigned again.
''' </summary>
Public Class ApplicationSettings
    Implements INotifyPropertyChanged
    Implements IDataErrorInfo

#Region "Privates ApplicationSetting"
    ''' <summary>
    ''' One SingleFormSettingObject per window context, such as ViewTransactions or EditConfig.
    ''' FillDefaultFormSetting fills it or the grouped loaders rebuild it. LoadPropertiesFromContext
    ''' reads it and UpdateListFromCurrentContext writes it back. Both touch every entry with a
    ''' matching Context, so with duplicate contexts all get the same values on save and the last
    ''' one wins on load.
    ''' </summary>
    Private allFormSettingObjects As New List(Of SingleFormSettingObject)
    ''' <summary>
    ''' Receives the migration notices and the "ignored" messages of the loaders. Each is written
    ''' with the name of the calling method as the second argument.
    ''' </summary>
    Private _MyAppLog As ApplicationTraceListener
    ''' <summary>
    ''' Supplies UserAppSettingsFilename, the single path that LoadApplicationSettings checks and
    ''' reads and that SaveApplicationSettings overwrites.
    ''' </summary>
    Private _MyAppPath As ApplicationPfade
    ''' <summary>
    ''' Kryptographischer Key verändern, wenn andere Version!!!!
    ''' </summary>
    ''' <remarks></remarks>
    Private _es As New EncryptionServices("ENCRYPTION_KEY_PLACEHOLDER")


#End Region

#Region "Application Setting - Trace Setting Attribute"
    ''' <summary>
    ''' Letzte, bekannte Position des MainForm - als Start-Point initialisiert
    ''' </summary>
    ''' <remarks></remarks>

    Private _MainFormLocation As Point = New Point(50, 50)
    ''' <summary>
    ''' Wurde MainFormLocation verändert
    ''' </summary>
    ''' <remarks></remarks>
    Private _MainFormLocationChanged As Boolean = False

    ''' <summary>
    ''' Letzter, bekannter Zustand (WindowState) des MainForm
    ''' </summary>
    ''' <remarks></remarks>
    Private _MainFormWindowState As FormWindowState = FormWindowState.Normal
    ''' <summary>
    ''' Wurde MainFormWindowState verändert
    ''' </summary>
    ''' <remarks></remarks>
    Private _MainFormWindowStateChanged As Boolean = False

    ''' <summary>
    ''' Letzte, bekannte Größe des MainForm - als Default-Size initialisiert
    ''' </summary>
    ''' <remarks></remarks>
    Private _MainFormSize As Size = New Size(400, 400)
    ''' <summary>
    ''' Wurde MainFormSize verändert
    ''' </summary>
    ''' <remarks></remarks>
    Private _MainFormSizeChanged As Boolean = False

#End Region


#Region "Application Setting - Trace Setting"

    '"ApplicationSetting-Attribut_Bezeichnung"
    ''' <summary>
    ''' Level der Logruntime.LogLevel
    ''' </summary>
    ''' <remarks></remarks>
    Private _LogLevel As LogLevel = LogLevel.AllMessages
    ''' <summary>
    ''' Wurde LogLeve verändert
    ''' </summary>
    ''' <remarks></remarks>
    Private _LogLevelChanged As Boolean = False

    ''' <summary>
    ''' Tage bevor ein Logfile weggelöscht wird
    ''' </summary>
    ''' <remarks></remarks>
    Private _LogRetentionDays As Integer = 30
    ''' <summary>
    ''' Wurde LogRetentionDays verändert
    ''' </summary>
    ''' <remarks></remarks>
    Private _LogRetentionDaysChanged As Boolean = False

    ''' <summary>
    ''' Anzahl an Logfiles, die behalten werden
    ''' </summary>
    ''' <remarks></remarks>
    Private _LogRetentionFiles As Integer = 10
    ''' <summary>
    ''' Wurde LogRetentionFiles verändert
    ''' </summary>
    ''' <remarks></remarks>
    Private _LogRetentionFilesChanged As Boolean = False

    ''' <summary>
    ''' Private Storage für verschlüsselte UserEmailAddress
    ''' </summary>
    ''' <remarks></remarks>
    Private _UserEmailAddress As String
    ''' <summary>
    ''' Private Storage für verschlüsseltes AuthenticationToken
    ''' </summary>
    ''' <remarks></remarks>
    Private _AuthenticationToken As String
    ''' <summary>
    ''' Private Storage für verschlüsseltes RegistrationStatus
    ''' </summary>
    ''' <remarks></remarks>
    Private _RegistrationStatus As String
    ''' <summary>
    ''' Private Storage für DataProvoder
    ''' </summary>
    ''' <remarks></remarks>
    Private _DataProvider As String
    ''' <summary>
    ''' Private Storage für ServiceOperationStart
    ''' </summary>
    ''' <remarks></remarks>
    Private _ServiceOperationStart As String
    ''' <summary>
    ''' Private Storage für ServiceOperationEnd 
    ''' </summary>
    ''' <remarks></remarks>
    Private _ServiceOperationEnd As String
    ''' <summary>
    ''' Private Storage für ServiceOperationIntervall 
    ''' </summary>
    ''' <remarks></remarks>
    Private _ServiceOperationIntervall As Integer
    ''' <summary>
    ''' Private Storage für DB UserId
    ''' </summary>
    ''' <remarks></remarks>
    Private _DbUserName As String
    ''' <summary>
    ''' Private Storage für UserPwd
    ''' </summary>
    ''' <remarks></remarks>
    Private _DbUserPwd As String
    ''' <summary>
    ''' Private Storage für  DbCatalog
    ''' </summary>
    ''' <remarks></remarks>
    Private _DbCatalog As String
    ''' <summary>
    ''' Private Storage für  DbServer
    ''' </summary>
    ''' <remarks></remarks>
    Private _dbServer As String
    ''' <summary>
    ''' Private Storage für DbTimeout
    ''' </summary>
    ''' <remarks></remarks>
    Private _dbConnectionTimeout As Integer

    ''' <summary>
    ''' Backing flag for AppSounds and SoundsEnabled. It starts False. Only an AppSounds assignment
    ''' of "ON", in any letter case, makes it True, and any other text makes it False again.
    ''' </summary>
    Private _SoundEnabled As Boolean = False
    ''' <summary>
    ''' Upper-cased copy of the last text assigned to AppSounds. The AppSounds getter does not
    ''' return it; it rebuilds "ON" or "OFF" from the flag, so an assigned "YES" reads back as
    ''' "OFF".
    ''' </summary>
    Private _SoundEnabledValue As String
    ''' <summary>
    ''' Name of the form context whose entry in allFormSettingObjects the live MainForm* values
    ''' belong to. It is Nothing until first assigned. VB compares a Nothing string like an empty
    ''' one, so at that point no entry matches and saves leave every context entry as it was.
    ''' </summary>
    Private _Context As String
    ''' <summary>
    ''' Becomes True on the first Context assignment and is never reset. ContextSet therefore only
    ''' tells whether a context was chosen at some point.
    ''' </summary>
    Private _ContextSet As Boolean = False
    ''' <summary>
    ''' Set to de-CH by the constructor, because a new instance starts with Nothing here.
    ''' </summary>
    Private _Culture As CultureInfo
    ''' <summary>
    ''' Works together with _ObservedAttributesCount as a start-up countdown. While this is False,
    ''' the six observed setters (the three MainForm* values and the three log values) store
    ''' silently and count down. The assignment that brings the count to zero still stores silently
    ''' and flips this to True. After that, changes notify, set their Changed flag and can trigger
    ''' an auto-save. ResetObjectInitialized restarts the countdown.
    ''' </summary>
    Private _IsObjectInitialized As Boolean
    ''' <summary>
    ''' Remaining silent assignments before _IsObjectInitialized turns True; ResetObjectInitialized
    ''' sets it to 8. Example: a 1.8 file with three log entries leaves it at 5 after loading. Two
    ''' later Context switches make three observed assignments each, so the count goes 4, 3, 2, then
    ''' 1, 0. Only MainFormSize of the second switch can raise PropertyChanged, provided nothing
    ''' else assigns these properties in between.
    ''' </summary>
    Private _ObservedAttributesCount As Integer
#End Region


#Region "Trace Property Accessor Procedures"

    ''' <summary>
    ''' True by default, so NotifyPropertyChanged rewrites the whole file after every observed
    ''' change once the countdown is over. Set it False to collect several changes and call
    ''' SaveApplicationSettings yourself; HasChanges and the Changed flags then show what is
    ''' pending.
    ''' </summary>
    Public Property AutoSaveChanges As Boolean = True


    ''' <summary>
    ''' Live location of the window of the current context. Loading and Context switches write it
    ''' through this setter, and SaveApplicationSettings copies it into the matching context entry.
    ''' </summary>
    Public Property MainFormLocation As Point
        Get
            Return _MainFormLocation
        End Get
        Set(value As Point)
            Dim PropertyName As String = "MainFormLocation"

            ' Before the countdown ends, the Else branch stores the value without any event.
            ' Values applied while loading therefore do not count as changes and do not start a
            ' save in the middle of the load.
            If _IsObjectInitialized Then
                ' Any error recorded for this property with SetError is dropped on every
                ' assignment, even one with an unchanged value.
                _Errors.Remove(PropertyName)

                ' Point equality compares X and Y. Assigning the current value raises nothing,
                ' leaves the Changed flag alone and causes no save.
                If _MainFormLocation <> value Then
                    _MainFormLocation = value
                    NotifyPropertyChanged(PropertyName)
                    ' The flag is set after NotifyPropertyChanged. With AutoSaveChanges on, the
                    ' save inside that call runs ResetAllChanged, and this line then sets the flag
                    ' to True again. The flag therefore also reads True after an auto-saved
                    ' change.
                    _MainFormLocationChanged = True
                End If

            Else
                'Wir halten einfach die Anzahl runter.
                _ObservedAttributesCount -= 1

                ' The assignment that takes the count to zero ends the countdown but is itself
                ' still stored silently below. Only later assignments take the notifying branch.
                If _ObservedAttributesCount = 0 Then
                    _IsObjectInitialized = True
                End If

                _MainFormLocation = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Assigning this flag calls NotifyPropertyChanged with a name containing "Changed", which that
    ''' method drops entirely: no event, no HasChanges, no save.
    ''' </summary>
    Public Property MainFormLocationChanged As Boolean
        Get
            Return _MainFormLocationChanged
        End Get
        Set(value As Boolean)
            _MainFormLocationChanged = value
            NotifyPropertyChanged("MainFormLocationChanged")
        End Set
    End Property

    ''' <summary>
    ''' Live window state of the current context. It follows the same countdown-or-notify pattern as
    ''' MainFormLocation and counts as one of the six observed setters.
    ''' </summary>
    Public Property MainFormWindowState As FormWindowState
        Get
            Return _MainFormWindowState
        End Get
        Set(value As FormWindowState)
            Dim PropertyName As String = "MainFormWindowState"
            If _IsObjectInitialized Then
                _Errors.Remove(PropertyName)

                ' Enum values compare by their underlying number, so only a different state counts
                ' as a change.
                If _MainFormWindowState <> value Then
                    _MainFormWindowState = value
                    NotifyPropertyChanged(PropertyName)
                    ' As with the location, this runs after the notification, so an auto-save
                    ' inside that call does not leave the flag False.
                    _MainFormWindowStateChanged = True
                End If

            Else
                'Wir halten einfach die Anzahl runter.
                _ObservedAttributesCount -= 1
                If _ObservedAttributesCount = 0 Then
                    _IsObjectInitialized = True
                End If

                _MainFormWindowState = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Its setter notifies under a name containing "Changed", which NotifyPropertyChanged ignores,
    ''' so assigning it never saves.
    ''' </summary>
    Public Property MainFormWindowStateChanged As Boolean
        Get
            Return _MainFormWindowStateChanged
        End Get
        Set(value As Boolean)
            _MainFormWindowStateChanged = value
            NotifyPropertyChanged("MainFormWindowStateChanged")
        End Set
    End Property

    ''' <summary>
    ''' Live window size of the current context. Size equality compares Width and Height, so a
    ''' resize that ends at the same values, e.g. 1150x900 to 1150x900, is not a change.
    ''' </summary>
    Public Property MainFormSize As Size
        Get
            Return _MainFormSize
        End Get
        Set(value As Size)
            Dim PropertyName As String = "MainFormSize"
            If _IsObjectInitialized Then
                _Errors.Remove(PropertyName)

                If _MainFormSize <> value Then
                    _MainFormSize = value
                    NotifyPropertyChanged(PropertyName)
                    ' Set after the notification for the same reason as the location flag.
                    _MainFormSizeChanged = True
                End If

            Else
                'Wir halten einfach die Anzahl runter.
                _ObservedAttributesCount -= 1
                If _ObservedAttributesCount = 0 Then
                    _IsObjectInitialized = True
                End If

                _MainFormSize = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Like the other Changed flags, assigning it raises no event and starts no save.
    ''' </summary>
    Public Property MainFormSizeChanged As Boolean
        Get
            Return _MainFormSizeChanged
        End Get
        Set(value As Boolean)
            _MainFormSizeChanged = value
            NotifyPropertyChanged("MainFormSizeChanged")
        End Set
    End Property


    ''' <summary>
    ''' Logging-Level in Enum-Logruntime.LogLEvel Konvertieren oder als Enum-Logruntime.LogLevel bereits übergeben
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LogLevel As LogLevel
        Get
            Return _LogLevel
        End Get
        Set(value As LogLevel)
            ' LogLevel is one of the six counted setters. Assigning it during loading counts down;
            ' after the countdown, a different level notifies, sets LogLevelChanged and can
            ' auto-save.
            Dim PropertyName As String = "LogLevel"
            If _IsObjectInitialized Then
                _Errors.Remove(PropertyName)

                ' The comparison is on the enum's number, so reassigning the same level is not a
                ' change.
                If _LogLevel <> value Then
                    _LogLevel = value
                    NotifyPropertyChanged(PropertyName)
                    _LogLevelChanged = True
                End If

            Else
                'Wir halten einfach die Anzahl runter.
                _ObservedAttributesCount -= 1
                If _ObservedAttributesCount = 0 Then
                    _IsObjectInitialized = True

                End If

                _LogLevel = value
            End If
        End Set
    End Property

    Public Property LogLevelChanged As Boolean
        Get
            Return _LogLevelChanged
        End Get
        Set(value As Boolean)
            _LogLevelChanged = value
            NotifyPropertyChanged("LogLevelChanged")
        End Set
    End Property

    ''' <summary>
    ''' Integer view of LogLevel. The getter is CInt of the enum. The setter casts back and goes
    ''' through the LogLevel setter, so it counts down, notifies and saves exactly like a direct
    ''' assignment.
    ''' </summary>
    Public Property LogLevelInt() As Integer

        Get

            Return CInt(LogLevel)

        End Get

        Set(value As Integer)

            ' CType to an enum does not check that the number is a defined member, so any Integer
            ' is accepted and stored.
            LogLevel = CType(value, LogLevel)

        End Set

    End Property

    ''' <summary>
    ''' Anzahl an Tagen, bevor ein Logfile weggelöscht wird
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LogRetentionDays As Integer
        Get
            Return _LogRetentionDays
        End Get
        Set(value As Integer)
            ' No range check is made: zero or negative day counts are stored and written to the
            ' file like any other Integer.
            Dim PropertyName As String = "LogRetentionDays"
            If _IsObjectInitialized Then
                _Errors.Remove(PropertyName)

                If _LogRetentionDays <> value Then
                    _LogRetentionDays = value
                    NotifyPropertyChanged(PropertyName)
                    _LogRetentionDaysChanged = True
                End If

            Else
                'Wir halten einfach die Anzahl runter.
                _ObservedAttributesCount -= 1
                If _ObservedAttributesCount = 0 Then
                    _IsObjectInitialized = True

                End If

                _LogRetentionDays = value
            End If
        End Set
    End Property

    Public Property LogRetentionDaysChanged As Boolean
        Get
            Return _LogRetentionDaysChanged
        End Get
        Set(value As Boolean)
            _LogRetentionDaysChanged = value
            NotifyPropertyChanged("LogRetentionDaysChanged")
        End Set
    End Property


    ''' <summary>
    ''' Anzahl an Logfiles, die behalten werden
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LogRetentionFiles As Integer
        Get
            Return _LogRetentionFiles
        End Get
        Set(value As Integer)
            ' Same pattern as LogRetentionDays. SettingsToList writes the value under the Log
            ' group, and the Log loop of every grouped loader reads it back.
            Dim PropertyName As String = "LogRetentionFiles"
            If _IsObjectInitialized Then
                _Errors.Remove(PropertyName)

                If _LogRetentionFiles <> value Then
                    _LogRetentionFiles = value
                    NotifyPropertyChanged(PropertyName)
                    _LogRetentionFilesChanged = True
                End If

            Else
                'Wir halten einfach die Anzahl runter.
                _ObservedAttributesCount -= 1
                If _ObservedAttributesCount = 0 Then
                    _IsObjectInitialized = True

                End If

                _LogRetentionFiles = value
            End If
        End Set
    End Property
    Public Property LogRetentionFilesChanged As Boolean
        Get
            Return _LogRetentionFilesChanged
        End Get
        Set(value As Boolean)
            _LogRetentionFilesChanged = value
            NotifyPropertyChanged("LogRetentionFilesChanged")
        End Set
    End Property

#End Region


#Region "Application Setting - Database Parameter"
    ''' <summary>
    ''' Geht über Encyrption-Service enc/dec
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property UserEmailAddress As String
        Get
            Return _UserEmailAddress
        End Get
        Set(value As String)
            ' Stores the text exactly as given. FillDefaultFormSetting assigns text it has already
            ' passed through _es.EncryptData, and the loaders assign the file text as read, so the
            ' file holds whatever form the caller supplied.
            _UserEmailAddress = value
        End Set
    End Property

    ''' <summary>
    ''' Geht über Encyrption-Service enc/dec
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AuthenticationToken As String
        Get
            Return _AuthenticationToken
        End Get
        Set(value As String)
            ' None of the DB-group properties notify or mark HasChanges. A new value reaches the
            ' file only with the next SaveApplicationSettings, whether called directly or
            ' triggered by an observed change.
            _AuthenticationToken = value
        End Set
    End Property

    ''' <summary>
    ''' Geht über Encyrption-Service enc/dec
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property RegistrationStatus As String
        Get
            Return _RegistrationStatus
        End Get
        Set(value As String)
            _RegistrationStatus = value
        End Set
    End Property

    ''' <summary>
    ''' Geht über Encyrption-Service enc/dec
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DataProvider As String
        Get
            Return _DataProvider
        End Get
        Set(value As String)
            ' The provider name drives the loaders and FillDefaultFormSetting. For "LOCAL" and for
            ' "AZURE" they replace DbUserName, DbUserPwd, DbServer and DbCatalog with fixed values
            ' from the code; any other text keeps the values read from the file.
            _DataProvider = value
        End Set
    End Property
    ''' <summary>
    ''' Geht über Encyrption-Service enc/dec
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ServiceOperationStart As String
        Get
            Return _ServiceOperationStart
        End Get
        Set(value As String)
            ' Kept as text such as "08:00:00", the default set by FillDefaultFormSetting and
            ' MigrateSettingsVersion16. Nothing in this class parses or checks it.
            _ServiceOperationStart = value
        End Set
    End Property
    ''' <summary>
    ''' Geht über Encyrption-Service enc/dec
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ServiceOperationEnd As String
        Get
            Return _ServiceOperationEnd
        End Get
        Set(value As String)
            _ServiceOperationEnd = value
        End Set
    End Property
    ''' <summary>
    ''' Geht über Encyrption-Service enc/dec
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ServiceOperationIntervall As Integer
        Get
            Return _ServiceOperationIntervall
        End Get
        Set(value As Integer)
            ' Stored and saved with type "Integer". The defaults set it to 30, and the 1.7 and 1.8
            ' loaders read it back with CType.
            _ServiceOperationIntervall = value
        End Set
    End Property

    ''' <summary>
    ''' Geht über Encyrption-Service enc/dec
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DbUserName As String
        Get
            Return _DbUserName
        End Get
        Set(value As String)
            _DbUserName = value
        End Set
    End Property

    ''' <summary>
    ''' Geht über Encyrption-Service enc/dec
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DbUserPwd As String
        Get
            Return _DbUserPwd
        End Get
        Set(value As String)
            ' Written to the DB group with type "String" exactly as held, so the file value is
            ' also what the LOCAL and AZURE branches of the loaders replace.
            _DbUserPwd = value
        End Set
    End Property

    ''' <summary>
    ''' Geht über Encyrption-Service enc/dec
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DbCatalog As String
        Get
            Return _DbCatalog
        End Get
        Set(value As String)
            _DbCatalog = value
        End Set
    End Property

    ''' <summary>
    ''' Geht über Encyrption-Service enc/dec
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DbServer As String
        Get
            Return _dbServer
        End Get
        Set(value As String)
            _dbServer = value
        End Set
    End Property
    ''' <summary>
    ''' Keine DB-Auswirkung, Connection-Aufbau
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DbConnectionTimeout As Integer
        Get
            Return _dbConnectionTimeout
        End Get
        Set(value As Integer)
            ' Default 20 from FillDefaultFormSetting. It is saved with type "Integer", so a
            ' non-numeric file value fails in Integer.Parse while the SettingObject is built,
            ' before any value of that load is applied.
            _dbConnectionTimeout = value
        End Set
    End Property
#End Region


#Region "Application Setting - App Parameters"
    ''' <summary>
    ''' Text view of the sound switch, stored in the App group under the name "Sound". The getter
    ''' always returns "ON" or "OFF", however the value was assigned.
    ''' </summary>
    Public Property AppSounds As String

        Get
            If _SoundEnabled Then
                Return "ON"
            Else
                Return "OFF"
            End If
        End Get
        Set(value As String)
            ' The value is upper-cased before the comparison, so "on" and "On" also enable sounds.
            ' A Nothing value throws at ToUpper.
            _SoundEnabledValue = value.ToUpper
            _SoundEnabled = False
            If _SoundEnabledValue = "ON" Then
                _SoundEnabled = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean form of the switch that AppSounds sets; it has no setter of its own.
    ''' </summary>
    Public ReadOnly Property SoundsEnabled As Boolean
        Get
            Return _SoundEnabled
        End Get
    End Property

    ''' <summary>
    ''' Public Storage für Context
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Context As String

        Get
            Return _Context
        End Get

        Set(value As String)
            ' Selects the form context and applies its stored geometry. Assigning the same context
            ' again reapplies the stored values. A name with no entry applies nothing and leaves
            ' the previous live values, which the next save then writes into no entry.
            _Context = value
            _ContextSet = True
            ' LoadPropertiesFromContext assigns through the observed setters. During the countdown
            ' these assignments count down; afterwards each differing value raises PropertyChanged
            ' and, with AutoSaveChanges on, saves.
            LoadPropertiesFromContext(_Context)
        End Set

    End Property

    Public ReadOnly Property ContextSet() As Boolean

        Get
            Return _ContextSet
        End Get

    End Property
#End Region


#Region "Exception-Helper/SingleSetting"
    ''' <summary>
    ''' Window geometry for one named context, as kept in allFormSettingObjects. Each value has a
    ''' Set flag, so the loaders can tell when all four parts have been read from the file and only
    ''' then add the object to the list.
    ''' </summary>
    Private Class SingleFormSettingObject
        Private _Context As String
        ''' <summary>
        ''' Each ...Set flag records that the matching value was assigned, even with a value equal
        ''' to the default; AllAttributesSet reads all four.
        ''' </summary>
        Private _ContextSet As Boolean
        Private _MainFormLocation As Point
        Private _MainFormLocationSet As Boolean
        Private _MainFormWindowState As FormWindowState
        Private _MainFormWindowStateSet As Boolean
        Private _MainFormSize As Size
        Private _MainFormSizeSet As Boolean

        Public Property Context() As String
            Get
                Return _Context
            End Get

            Set(value As String)

                ' Context may be assigned any number of times with the same value, and the loaders
                ' do that for every Form row of a context. A different value after the first
                ' throws. In the loaders this means a context whose three rows were not all read
                ' before the next context began.
                If Not _ContextSet Then
                    _Context = value
                    _ContextSet = True
                ElseIf value <> _Context Then
                    Throw New Exception("FATAL: Context can be set only once per SingleFormSettingObject. Error in Class 'ApplicationSettings'")
                End If
            End Set
        End Property


        Public Property MainFormLocation() As Point
            Get
                Return _MainFormLocation
            End Get

            Set(value As Point)
                _MainFormLocation = value
                _MainFormLocationSet = True
            End Set
        End Property

        Public Property MainFormWindowState() As FormWindowState
            Get
                Return _MainFormWindowState
            End Get

            Set(value As FormWindowState)
                _MainFormWindowState = value
                _MainFormWindowStateSet = True
            End Set
        End Property

        Public Property MainFormSize() As Size
            Get
                Return _MainFormSize
            End Get

            Set(value As Size)
                _MainFormSize = value
                _MainFormSizeSet = True
            End Set
        End Property

        Public ReadOnly Property AllAttributesSet As Boolean
            Get
                ' True only after Context, location, window state and size have each been assigned
                ' at least once. And evaluates all four flags without short-circuiting.
                Return _ContextSet And _MainFormLocationSet And _MainFormWindowStateSet And _MainFormSizeSet
            End Get
        End Property

        Public Sub New()
            _ContextSet = False
            _MainFormLocationSet = False
            _MainFormWindowStateSet = False
            _MainFormSizeSet = False
        End Sub

        Public Overrides Function ToString() As String

            Return String.Format("{0}, {1}, {2}", Context, MainFormLocation.ToString, _MainFormSize.ToString, MainFormWindowState.ToString)
        End Function

    End Class

    ''' <summary>
    ''' One typed row of the settings file. When saving, SettingsToList fills the group, context,
    ''' name, type and typed value, and SettingValueFormated turns the value into file text. When
    ''' loading, the XElement constructor reads the text and ConvertValue parses it into
    ''' SettingValueObject.
    ''' </summary>
    Private Class SettingObject

        Private _SettingGroup As String
        Private _Context As String
        Private _SettingName As String
        Private _SettingValue As String
        ''' <summary>
        ''' Typed value: a String, Integer, Point, Size, FormWindowState or LogLevel, depending on
        ''' _SettingType, or Nothing for an unknown type name.
        ''' </summary>
        Private _SettingValueObject As Object
        Private _SettingType As String

        ''' <summary>
        ''' Tells ConvertValue whether to parse SettingValue into a typed object or to format
        ''' SettingValueObject as file text.
        ''' </summary>
        Private Enum ConversionDirection
            ToTargetValue = 0
            ToStringValue = 1
        End Enum

        ''' <summary>
        ''' "App", "Log", "Form" or "DB", which decides the element a row is saved under. Rows read
        ''' from the file leave it Nothing, because the loaders already know the group from the
        ''' element they queried.
        ''' </summary>
        Public Property SettingGroup As String
            Get
                Return _SettingGroup
            End Get
            Set(value As String)
                _SettingGroup = value
            End Set
        End Property
        Public Property Context As String
            Get
                Return _Context
            End Get
            Set(value As String)
                _Context = value
            End Set
        End Property

        Public Property SettingName As String
            Get
                Return _SettingName
            End Get
            Set(value As String)
                _SettingName = value
            End Set
        End Property

        Public Property SettingValue As String
            Get
                Return _SettingValue
            End Get
            Set(value As String)
                _SettingValue = value
            End Set
        End Property

        Public Property SettingValueObject As Object
            Get
                Return _SettingValueObject
            End Get
            Set(value As Object)
                _SettingValueObject = value
            End Set
        End Property

        Public Property SettingType As String
            Get
                Return _SettingType
            End Get
            Set(value As String)
                _SettingType = value
            End Set
        End Property

        ''' <summary>
        ''' File text of the typed value, used as the Value attribute when saving. It is always
        ''' produced from SettingValueObject, never from SettingValue.
        ''' </summary>
        Public ReadOnly Property SettingValueFormated As String
            Get
                Return CStr(ConvertValue(ConversionDirection.ToStringValue))
            End Get

        End Property

        Public Overrides Function ToString() As String

            ' Example output: "Global, LogRetentionDays, 30 (Integer)".
            Return String.Format("{0}, {1}, {2} ({3})", Context, SettingName, SettingValueFormated, SettingType)
        End Function

        ''' <summary>
        ''' Used with object initializers in SettingsToList, where SettingValue stays Nothing and
        ''' only SettingValueObject carries the value.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Reads one Setting element. All four attributes Context, Name, Type and Value must exist;
        ''' a missing one makes Attribute return Nothing, and reading its Value throws.
        ''' </summary>
        Public Sub New(xe As XElement)
            Context = xe.Attribute("Context").Value
            SettingName = xe.Attribute("Name").Value
            SettingType = xe.Attribute("Type").Value
            SettingValue = xe.Attribute("Value").Value
            ' Runs last because ConvertValue needs both SettingType and SettingValue. A value that
            ' does not parse for its type throws here, so one bad row stops the whole loader query
            ' before any setting is applied.
            SettingValueObject = ConvertValue(ConversionDirection.ToTargetValue)
        End Sub

        ''' <summary>
        ''' Converts between file text and typed value for six type names: String, Integer, Point,
        ''' Size, FormWindowState and LogLevel. Parsing reads SettingValue and formatting reads
        ''' _SettingValueObject; any other type name returns Nothing in both directions.
        ''' </summary>
        Private Function ConvertValue(direction As ConversionDirection) As Object
            '############
            'ACHTUNG: In den Regions Integer, String unbedingt formated darstellen für das XML! Kein .ToString 
            '############

            #Region "String"
            Select Case SettingType
                Case "String"
                    'FROM: String   TO: String
                    If direction = ConversionDirection.ToTargetValue Then
                        Return SettingValue.ToString
                    ElseIf direction = ConversionDirection.ToStringValue Then
                        Return _SettingValueObject.ToString
                    Else
                        Return Nothing
                    End If

                    #End Region

                    #Region "Integer"
                Case "Integer"
                    'FROM Integer    TO: Integer
                    If direction = ConversionDirection.ToTargetValue Then
                        ' Integer.Parse throws FormatException for text such as "30d" and
                        ' OverflowException beyond the Int32 range.
                        Return Integer.Parse(SettingValue)
                    ElseIf direction = ConversionDirection.ToStringValue Then
                        Return _SettingValueObject.ToString
                    Else
                        Return Nothing
                    End If

                    #End Region

                    #Region "Point"
                Case "Point"
                    'FROM: "{X=xxx,Y=yyy}"    TO: Point
                    If direction = ConversionDirection.ToTargetValue Then
                        ' File text is "X,Y" without braces, as written by the formatting branch
                        ' below: "350,340" splits into "350" and "340" and becomes Point(350,
                        ' 340). Text with no comma throws IndexOutOfRangeException at index 1.
                        Return New Point(CInt(SettingValue.Split(","c)(0)),
                                                               CInt(SettingValue.Split(","c)(1))
                                                              )

                    ElseIf direction = ConversionDirection.ToStringValue Then
                        ' Writes only the two numbers, e.g. Point(600, 50) becomes "600,50", so
                        ' the parsing branch can read it back.
                        Return String.Format("{0},{1}", (DirectCast(_SettingValueObject, Point)).X,
                                                                           (DirectCast(_SettingValueObject, Point)).Y
                             )

                    Else
                        Return Nothing
                    End If

                    #End Region

                    #Region "Size"
                Case "Size"
                    'FROM: "{Width=,Height=}"    TO: Size
                    If direction = ConversionDirection.ToTargetValue Then
                        ' Same "a,b" layout as Point, with Width first: "1200,900" becomes
                        ' Size(1200, 900).
                        Return New Size(CInt(SettingValue.Split(","c)(0)),
                                                           CInt(SettingValue.Split(","c)(1))
                                                          )

                    ElseIf direction = ConversionDirection.ToStringValue Then
                        ' Formats Width then Height, e.g. Size(1550, 690) becomes "1550,690".
                        Return String.Format("{0},{1}", (DirectCast(_SettingValueObject, Size)).Width,
                                                                           (DirectCast(_SettingValueObject, Size)).Height
                             )

                    Else
                        Return Nothing
                    End If

                    #End Region

                    #Region "FormWindowState"
                Case "FormWindowState"
                    'FROM: "{xxx}"    TO: FormWindowState
                    If direction = ConversionDirection.ToTargetValue Then
                        ' Enum.Parse accepts a member name such as "Normal" or "Maximized", which
                        ' is what ToString writes, and also a numeric string. Any other text
                        ' throws ArgumentException.
                        Return CType([Enum].Parse(GetType(FormWindowState), SettingValue), FormWindowState)
                    ElseIf direction = ConversionDirection.ToStringValue Then
                        Return _SettingValueObject.ToString

                    Else
                        Return Nothing
                    End If

                    #End Region

                    #Region "LogLevel"
                Case "LogLevel"
                    'FROM: "{xxx}"    TO: LogLevel

                    If direction = ConversionDirection.ToTargetValue Then
                        ' Same round trip for LogLevel: ToString writes the member name, and
                        ' Enum.Parse reads it back.
                        Return CType([Enum].Parse(GetType(LogLevel), SettingValue), LogLevel)
                    ElseIf direction = ConversionDirection.ToStringValue Then
                        Return _SettingValueObject.ToString
                    Else
                        Return Nothing
                    End If

                    #End Region

                ' For an unknown type name, SettingValueObject becomes Nothing, and the loaders'
                ' CInt or CType of it yields the type's default value for that setting.
                Case Else
                    Return Nothing
            End Select
        End Function

    End Class
#End Region

#Region "All Form Settings"
    ''' <summary>
    ''' Restarts the start-up countdown with 8 silent assignments. It is called by the constructor
    ''' and again by LoadApplicationSettings right after the file is read, so an explicit reload
    ''' also applies its values silently.
    ''' </summary>
    Private Sub ResetObjectInitialized()
        _IsObjectInitialized = False
        _ObservedAttributesCount = 8


    End Sub
    ''' <summary>
    ''' Konstruktor - Declare, Init aller Variablen
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(AppTraceListener As ApplicationTraceListener, AppPfade As ApplicationPfade)

        ' Both must be assigned before LoadApplicationSettings runs, since it needs the file name
        ' and the log.
        _MyAppLog = AppTraceListener
        _MyAppPath = AppPfade


        ' A new instance always has Nothing here, so the constructor always sets de-CH.
        If IsNothing(_Culture) Then
            _Culture = New CultureInfo("de-CH")
        End If

        ' Starts the countdown before any value is loaded; LoadApplicationSettings restarts it
        ' once more after reading the file.
        ResetObjectInitialized()

        'Einstellungen laden
        LoadApplicationSettings()

    End Sub

    ''' <summary>
    ''' Einstellungen speichern, First-Level des Aufrufs, alle Settings drehen
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SaveApplicationSettings()
        'update lists from current context
        UpdateListFromCurrentContext()
        'Umwandlung in GenericSettingObject
        Dim settingList As List(Of SettingObject) = SettingsToList()

        'Settings-File speichern
        Dim doc = <?xml version="1.0" encoding="UTF-8" standalone="yes"?>
                  <!--ApplicationSetting -->
                  <Document Version="1.8">
                      <Info>
                          <StoredAt><%= Date.Now.ToString %></StoredAt>
                          <StoredBy><%= $"{Environment.UserDomainName}\{Environment.UserName}" %></StoredBy>
                          <StoredOn><%= $"{Environment.MachineName}" %></StoredOn>
                      </Info>
                      <ApplicationSettings>
                          <%= From p In settingList Where p.SettingGroup = "App"
                              Select <Setting Context=<%= p.Context %>
                                          Name=<%= p.SettingName %>
                                          Value=<%= p.SettingValueFormated %>
                                          Type=<%= p.SettingType %>>
                                     </Setting>
                          %>
                      </ApplicationSettings>
                      <LogSettings>
                          <%= From p In settingList Where p.SettingGroup = "Log"
                              Select <Setting Context=<%= p.Context %>
                                          Name=<%= p.SettingName %>
                                          Value=<%= p.SettingValueFormated %>
                                          Type=<%= p.SettingType %>>
                                     </Setting>
                          %>
                      </LogSettings>
                      <FormSettings>
                          <%= From p In settingList Where p.SettingGroup = "Form"
                              Select <Setting Context=<%= p.Context %>
                                          Name=<%= p.SettingName %>
                                          Value=<%= p.SettingValueFormated %>
                                          Type=<%= p.SettingType %>>
                                     </Setting>
                          %>
                      </FormSettings>
                      <DatabaseSettings>
                          <%= From p In settingList Where p.SettingGroup = "DB"
                              Select <Setting Context=<%= p.Context %>
                                          Name=<%= p.SettingName %>
                                          Value=<%= p.SettingValueFormated %>
                                          Type=<%= p.SettingType %>>
                                     </Setting>
                          %>
                      </DatabaseSettings>

                  </Document>
        ' UpdateListFromCurrentContext runs before SettingsToList so that the live window values
        ' are in the current context entry when the rows are built. The save replaces the whole
        ' file. Version "1.8" in the literal above is the case LoadApplicationSettings reads
        ' without migration, so a changed layout needs a new version there and a new case in the
        ' loader.
        doc.Save(_MyAppPath.UserAppSettingsFilename)

        'Reset Changed-Properties
        ResetAllChanged()
    End Sub

    ''' <summary>
    ''' Applies the stored geometry of the named context to the live MainForm* properties. Every
    ''' entry with that context is applied in list order, so with duplicates the last one wins; an
    ''' unknown name changes nothing.
    ''' </summary>
    Private Sub LoadPropertiesFromContext(Context As String)

        For Each item As SingleFormSettingObject In allFormSettingObjects
            If item.Context = Context Then

                ' Location, window state and size are assigned in this order through the observed
                ' setters. Each assignment counts as one step of the countdown.
                Me.MainFormLocation = item.MainFormLocation
                Me.MainFormWindowState = item.MainFormWindowState
                Me.MainFormSize = item.MainFormSize
            End If
        Next

    End Sub
    ''' <summary>
    ''' Reverse of LoadPropertiesFromContext: writes the live values into every entry whose context
    ''' equals the current Context. The item setters do not notify, so this cannot start another
    ''' save.
    ''' </summary>
    Private Sub UpdateListFromCurrentContext()

        For Each item As SingleFormSettingObject In allFormSettingObjects
            If item.Context = Context Then
                item.MainFormLocation = Me.MainFormLocation
                item.MainFormWindowState = Me.MainFormWindowState
                item.MainFormSize = Me.MainFormSize
            End If
        Next


    End Sub

    ''' <summary>
    ''' Builds the first-start defaults: five context entries with fixed geometry, encrypted
    ''' "unknown" and "Unregistered" account values, the LOCAL provider with its fixed connection
    ''' values, a service interval of 30, a connection timeout of 20, and sounds on. It appends to
    ''' allFormSettingObjects without clearing it. Grouped loaders clear the list later; flat
    ''' loaders keep these entries.
    ''' </summary>
    Private Sub FillDefaultFormSetting()


        'View Transactions
        Dim singleSettingObj As New SingleFormSettingObject

        singleSettingObj.Context = "ViewTransactions"
        singleSettingObj.MainFormLocation = New Point(350, 340)
        singleSettingObj.MainFormSize = New Size(1550, 690)
        singleSettingObj.MainFormWindowState = FormWindowState.Normal

        ' All four parts were just assigned, so the check passes and the entry is added. The
        ' variable is then reused for the next context.
        If singleSettingObj.AllAttributesSet Then
            allFormSettingObjects.Add(singleSettingObj)
            singleSettingObj = Nothing
        End If

        singleSettingObj = New SingleFormSettingObject
        singleSettingObj.Context = "EditConfig"
        singleSettingObj.MainFormLocation = New Point(600, 50)
        singleSettingObj.MainFormSize = New Size(1200, 900)
        singleSettingObj.MainFormWindowState = FormWindowState.Normal

        If singleSettingObj.AllAttributesSet Then
            allFormSettingObjects.Add(singleSettingObj)
            singleSettingObj = Nothing
        End If

        singleSettingObj = New SingleFormSettingObject
        singleSettingObj.Context = "UploadTransactions"
        singleSettingObj.MainFormLocation = New Point(420, 120)
        singleSettingObj.MainFormSize = New Size(1150, 900)
        singleSettingObj.MainFormWindowState = FormWindowState.Normal

        If singleSettingObj.AllAttributesSet Then
            allFormSettingObjects.Add(singleSettingObj)
            singleSettingObj = Nothing
        End If

        singleSettingObj = New SingleFormSettingObject
        singleSettingObj.Context = "PriceDownload"
        singleSettingObj.MainFormLocation = New Point(420, 120)
        singleSettingObj.MainFormSize = New Size(1150, 900)
        singleSettingObj.MainFormWindowState = FormWindowState.Normal

        If singleSettingObj.AllAttributesSet Then
            allFormSettingObjects.Add(singleSettingObj)
            singleSettingObj = Nothing
        End If

        singleSettingObj = New SingleFormSettingObject
        singleSettingObj.Context = "PrepareTradingViewChartData"
        singleSettingObj.MainFormLocation = New Point(400, 160)
        singleSettingObj.MainFormSize = New Size(1000, 600)
        singleSettingObj.MainFormWindowState = FormWindowState.Normal

        If singleSettingObj.AllAttributesSet Then
            allFormSettingObjects.Add(singleSettingObj)
            singleSettingObj = Nothing
        End If

        ' Only these three values go through _es.EncryptData here. They are stored as the
        ' resulting text and saved like any other string.
        UserEmailAddress = _es.EncryptData("unknown")
        AuthenticationToken = _es.EncryptData("unknown")
        RegistrationStatus = _es.EncryptData("Unregistered")

        ' Set before the provider check below, so the LOCAL branch fills the four connection
        ' values.
        DataProvider = "LOCAL"
        ServiceOperationStart = "08:00:00"
        ServiceOperationEnd = "23:00:00"
        ServiceOperationIntervall = 30
        DbConnectionTimeout = 20
        AppSounds = "ON"

        ' These are the same fixed LOCAL values that the grouped loaders and
        ' MigrateSettingsVersion16 assign.
        If DataProvider = "LOCAL" Then
            DbUserName = "EmBytN/urbTICJXIoMIO39aGepPE1Uoz"
            DbUserPwd = "nME4uScpARGXMpwED+ESW94vCTyv544gBova/S01zFA="
            DbServer = "y0U7GBIEWIqoZ9IZ7tWIvwgLRcU0Taik0Q1uemnczIYK70DAV4BLGRvPnvuh1T1w"
            DbCatalog = "1Oy2FeoeB6aY6ZOK4AWC5yb+2yxfVGcpjDLFOjrWkGMSKNyYKylzAA=="

        End If

        If DataProvider = "AZURE" Then
            DbUserName = "EmBytN/urbTICJXIoMIO39aGepPE1Uoz"
            DbUserPwd = "nME4uScpARGXMpwED+ESW94vCTyv544gBova/S01zFA="
            DbServer = "+Ms2cr59TCUDovr7kGZnKBgDKEBw=E/Bvc/3AqmzqeriMMx0hqc+JA6IQhAbwowtg+bBZdhASIenndy+O9uxvUc="
            DbCatalog = "1Oy2FeoeB6aY6ZOK4AWC5yb+2yxfVGcpjDLFOjrWkGMSKNyYKylzAA=="

        End If


    End Sub

    ''' <summary>
    ''' Flattens every persisted value into SettingObject rows in file order: three Log rows, one
    ''' App row, three Form rows per context (location, window state, size) and twelve DB rows. With
    ''' the five default contexts that is 3 + 1 + 15 + 12 = 31 rows. Keeping each context's three
    ''' rows together is what the loaders rely on.
    ''' </summary>
    Private Function SettingsToList() As List(Of SettingObject)
        Dim List As New List(Of SettingObject)


        ' Each row carries its type name. That name becomes the Type attribute and selects the
        ' parser in ConvertValue on the next load.
        List.Add(New SettingObject With {.SettingGroup = "Log",
                                         .Context = "Global",
                                         .SettingName = "LogLevel",
                                         .SettingValueObject = Me.LogLevel,
                                         .SettingType = "LogLevel"})

        List.Add(New SettingObject With {.SettingGroup = "Log",
                                         .Context = "Global",
                                         .SettingName = "LogRetentionDays",
                                         .SettingValueObject = LogRetentionDays,
                                         .SettingType = "Integer"})
        List.Add(New SettingObject With {.SettingGroup = "Log",
                                         .Context = "Global",
                                         .SettingName = "LogRetentionFiles",
                                         .SettingValueObject = LogRetentionFiles,
                                         .SettingType = "Integer"})

        ' Stored as the text "ON" or "OFF" from the AppSounds getter, with type "String".
        List.Add(New SettingObject With {.SettingGroup = "App",
                                        .Context = "Global",
                                        .SettingName = "Sound",
                                        .SettingValueObject = AppSounds,
                                        .SettingType = "String"})


        ' Reads the list entries, not the live MainForm* values. The live values reach the current
        ' context entry only through UpdateListFromCurrentContext.
        For Each item As SingleFormSettingObject In allFormSettingObjects

            List.Add(New SettingObject With {.SettingGroup = "Form",
                                             .Context = item.Context,
                                             .SettingName = "MainFormLocation",
                                             .SettingValueObject = item.MainFormLocation,
                                             .SettingType = "Point"})

            List.Add(New SettingObject With {.SettingGroup = "Form",
                                             .Context = item.Context,
                                             .SettingName = "MainFormWindowState",
                                             .SettingValueObject = item.MainFormWindowState,
                                             .SettingType = "FormWindowState"})

            List.Add(New SettingObject With {.SettingGroup = "Form",
                                             .Context = item.Context,
                                             .SettingName = "MainFormSize",
                                             .SettingValueObject = item.MainFormSize,
                                             .SettingType = "Size"})
        Next

        ' Account and connection strings are written as held in memory, under the group "DB",
        ' which becomes the DatabaseSettings element.
        List.Add(New SettingObject With {.SettingGroup = "DB",
                                         .Context = "Global",
                                         .SettingName = "UserEmailAddress",
                                         .SettingValueObject = UserEmailAddress,
                                         .SettingType = "String"})

        List.Add(New SettingObject With {.SettingGroup = "DB",
                                         .Context = "Global",
                                         .SettingName = "AuthenticationToken",
                                         .SettingValueObject = AuthenticationToken,
                                         .SettingType = "String"})

        List.Add(New SettingObject With {.SettingGroup = "DB",
                                         .Context = "Global",
                                         .SettingName = "RegistrationStatus",
                                         .SettingValueObject = RegistrationStatus,
                                         .SettingType = "String"})

        List.Add(New SettingObject With {.SettingGroup = "DB",
                                         .Context = "Global",
                                         .SettingName = "DbUserName",
                                         .SettingValueObject = DbUserName,
                                         .SettingType = "String"})

        List.Add(New SettingObject With {.SettingGroup = "DB",
                                         .Context = "Global",
                                         .SettingName = "DbUserPwd",
                                         .SettingValueObject = DbUserPwd,
                                         .SettingType = "String"})

        List.Add(New SettingObject With {.SettingGroup = "DB",
                                         .Context = "Global",
                                         .SettingName = "DbServer",
                                         .SettingValueObject = DbServer,
                                         .SettingType = "String"})

        List.Add(New SettingObject With {.SettingGroup = "DB",
                                         .Context = "Global",
                                         .SettingName = "DbCatalog",
                                         .SettingValueObject = DbCatalog,
                                         .SettingType = "String"})
        List.Add(New SettingObject With {.SettingGroup = "DB",
                                       .Context = "Global",
                                       .SettingName = "DbConnectionTimeout",
                                       .SettingValueObject = DbConnectionTimeout,
                                       .SettingType = "Integer"})

        List.Add(New SettingObject With {.SettingGroup = "DB",
                                         .Context = "Global",
                                         .SettingName = "DataProvider",
                                         .SettingValueObject = DataProvider,
                                         .SettingType = "String"})

        List.Add(New SettingObject With {.SettingGroup = "DB",
                                         .Context = "Global",
                                         .SettingName = "ServiceOperationStart",
                                         .SettingValueObject = ServiceOperationStart,
                                         .SettingType = "String"})

        List.Add(New SettingObject With {.SettingGroup = "DB",
                                         .Context = "Global",
                                         .SettingName = "ServiceOperationEnd",
                                         .SettingValueObject = ServiceOperationEnd,
                                         .SettingType = "String"})

        List.Add(New SettingObject With {.SettingGroup = "DB",
                                        .Context = "Global",
                                        .SettingName = "ServiceOperationIntervall",
                                        .SettingValueObject = ServiceOperationIntervall,
                                        .SettingType = "Integer"})

        Return List
    End Function

    ''' <summary>
    ''' Einstellungen aus Datei laden - versioniert
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadApplicationSettings()
        'Settingdatei ist nicht vorhanden -> erstellen - mit Default-Values befüllen

        If Not My.Computer.FileSystem.FileExists(_MyAppPath.UserAppSettingsFilename) Then

            ' When there is no file yet, the defaults are built and saved as a 1.8 file and the
            ' list is cleared. The code below then reads that file back like any other, so the
            ' first start and later starts share one path.
            FillDefaultFormSetting()
            SaveApplicationSettings()
            allFormSettingObjects.Clear()

        End If
        'ensure XML document is loaded
        Dim doc As XDocument = XDocument.Load(_MyAppPath.UserAppSettingsFilename)


        'Version feststellen
        Dim DocVersion As XAttribute
        ' XDocument.Load throws on a file that is not well-formed XML. Descendants finds Document
        ' elements at any depth.
        Dim qryDocVersion = From xe In doc.Descendants("Document")
                            Select xe.Attribute("Version")
        ' Takes the Version attribute of the first Document element. If there is none, DocVersion
        ' is Nothing, and reading its Value below throws before any case is chosen.
        DocVersion = qryDocVersion.FirstOrDefault

        ' Restarts the countdown so the values applied by the chosen loader do not notify or start
        ' saves.
        ResetObjectInitialized()

        'Alte Version migrieren. Wichtige Settings bleiben erhalten.
        Select Case DocVersion.Value
#Region "Version 1.8"
            ' Current layout: the file is loaded and nothing is saved.
            Case "1.8"

                'Current-Version - kein Migrations-Step notwendig
                'Load Settings und zurück

                LoadSettingsVersion18(doc)
#End Region

                ' Leaves before any migration case; a 1.8 file is never rewritten on load.
                Exit Sub

                #Region "Version 1.7"

            ' MigrateSettingsVersion17 makes no changes, so a 1.7 file is loaded as it is and
            ' rewritten with Version 1.8.
            Case "1.7"

                'Lade Daten der Version 1.7 
                '/ Verschiebe in Version 1.8
                LoadSettingsVersion17(doc)
                MigrateSettingsVersion17(doc)

                'Gib Information aus, dass gemigrated wurde.
                SaveApplicationSettings()
                ' The notice is logged only after the rewritten file has been saved.
                _MyAppLog.WriteLine("Settings Version 1.7 successfully migrated to current version.", Reflection.MethodBase.GetCurrentMethod.Name.ToString)

                Exit Sub

#End Region

#Region "Version 1.6"

            ' The 1.6 loader ignores provider and service rows. MigrateSettingsVersion16 then sets
            ' LOCAL, the 08:00:00 to 23:00:00 window, interval 30 and the LOCAL connection values
            ' before the file is rewritten as 1.8.
            Case "1.6"

                'Lade Daten der Version 1.6 
                '/ Verschiebe in Version 1.7
                LoadSettingsVersion16(doc)
                MigrateSettingsVersion16(doc)

                'Gib Information aus, dass gemigrated wurde.
                SaveApplicationSettings()
                _MyAppLog.WriteLine("Settings Version 1.6 successfully migrated to current version.", Reflection.MethodBase.GetCurrentMethod.Name.ToString)

                Exit Sub


#End Region

#Region "Version 1.5"

            ' 1.5 files lack the entries that came later. They start from the first-start defaults,
            ' the file's values replace them, MigrateSettingsVersion15 adds a missing PriceDownload
            ' window entry and MigrateSettingsVersion16 sets the provider, service-window and
            ' connection values as it does for a 1.6 file.
            Case "1.5"

                'Lade Daten der Version 1.5 
                '/ Verschiebe in Version 1.6
                FillDefaultFormSetting()
                ' LoadSettingsVersion15 clears the context entries that FillDefaultFormSetting
                ' just added, so only the file's contexts, plus any added by
                ' MigrateSettingsVersion15, remain. Default account, timeout and sound values
                ' survive unless the file has its own.
                LoadSettingsVersion15(doc)
                ' The two migrations touch different values (the context list versus provider and
                ' connection values), so their order does not change the result.
                MigrateSettingsVersion15(doc)
                MigrateSettingsVersion16(doc)

                'Gib Information aus, dass gemigrated wurde.
                SaveApplicationSettings()
                _MyAppLog.WriteLine("Settings Version 1.5 successfully migrated to current version.", Reflection.MethodBase.GetCurrentMethod.Name.ToString)

                Exit Sub

                #End Region

                #Region "Version 1.4"
            ' Versions 1.4 and older keep all values as flat Setting elements without groups. They
            ' are applied straight to the current window and log fields, not to the per-context
            ' list. Everything else they lack keeps the first-start defaults.
            Case "1.4"

                'Old Version - Migration-Step auf v1.5
                'Lade Daten der Version 1.4 
                '/ Verschiebe in Version 1.5
                FillDefaultFormSetting()
                ' LoadSettingsVersion14 sets the live window values but does not update any
                ' context entry, so the saved Form rows keep the default geometry.
                LoadSettingsVersion14(doc)

                'Gib Information aus, dass gemigrated wurde.
                SaveApplicationSettings()
                _MyAppLog.WriteLine("Settings Version 1.4 successfully migrated to current version.", Reflection.MethodBase.GetCurrentMethod.Name.ToString)

                Exit Sub
                #End Region

                #Region "Version 1.3"
            Case "1.3"

                'Old Version - Migration-Step auf v1.5
                'Lade Daten der Version 1.3 
                '/ Verschiebe in Version 1.4
                FillDefaultFormSetting()
                ' Same flat handling as 1.4, except that LoadSettingsVersion13 reports unknown
                ' rows only in a message box and writes no log line.
                LoadSettingsVersion13(doc)

                'Gib Information aus, dass gemigrated wurde.
                SaveApplicationSettings()
                _MyAppLog.WriteLine("Settings Version 1.3 successfully migrated to current version.", Reflection.MethodBase.GetCurrentMethod.Name.ToString)

                Exit Sub
                #End Region

                #Region "Version 1.2"
            Case "1.2"

                'Old Version - Migration-Step auf v1.5
                'Lade Daten der Version 1.2 
                '/ Verschiebe in Version 1.3
                FillDefaultFormSetting()
                ' LoadSettingsVersion12 knows only the three window values and the log level.
                ' Retention rows in such a file are reported as invalid, and the defaults stay.
                LoadSettingsVersion12(doc)

                'Gib Information aus, dass gemigrated wurde.
                SaveApplicationSettings()
                _MyAppLog.WriteLine("Settings Version 1.2 successfully migrated to current version.", Reflection.MethodBase.GetCurrentMethod.Name.ToString)

                Exit Sub
                #End Region

                #Region "Version 1.1"
            Case "1.1"

                'Old Version - Migration-Step auf v1.5
                'Lade Daten der Version 1.1 
                '/ Verschiebe in Version 1.2
                FillDefaultFormSetting()
                ' Version 1.1 values are read from raw attributes, not through SettingObject; see
                ' LoadSettingsVersion11.
                LoadSettingsVersion11(doc)

                'Gib Information aus, dass gemigrated wurde.
                SaveApplicationSettings()
                _MyAppLog.WriteLine("Settings Version 1.1 successfully migrated to current version.", Reflection.MethodBase.GetCurrentMethod.Name.ToString)

                Exit Sub
                #End Region


                #Region "Version 1.0"
            Case "1.0"
                'Old Version - Migration-Step auf v1.5
                'Lade Daten der Version 1.0 
                '/ Verschiebe in Version 1.1

                FillDefaultFormSetting()
                ' LoadSettingsVersion10 reads nothing, so a 1.0 file ends up with the first-start
                ' defaults only, which are then saved as 1.8.
                LoadSettingsVersion10(doc)

                'Gib Information aus, dass gemigrated wurde.
                SaveApplicationSettings()
                _MyAppLog.WriteLine("Settings Version 1.0 successfully migrated to current version.", Reflection.MethodBase.GetCurrentMethod.Name.ToString)

                Exit Sub

                #End Region

            Case Else
                ' An unknown version shows a message and loads nothing; the file is left as it is.
                ' The object keeps the values it had before this call, which on construction means
                ' the field defaults and no context entries.
                MsgBox("Invalid Settings File Format. No Settings available...")
                Exit Sub

        End Select
    End Sub

    ''' <summary>
    ''' Reads the four groups of the current layout. Each group is found anywhere in the document by
    ''' element name, and every child element becomes a SettingObject, so one row that fails to
    ''' parse throws before any value is applied.
    ''' </summary>
    Private Sub LoadSettingsVersion18(doc As XDocument)

        Dim LogSettings As List(Of SettingObject) = (From xe In doc.Descendants("LogSettings").Elements()
                                                     Select New SettingObject(xe)).ToList()

        Dim FormSettings As List(Of SettingObject) = (From xe In doc.Descendants("FormSettings").Elements()
                                                      Select New SettingObject(xe)).ToList()
        Dim DatabaseSettings As List(Of SettingObject) = (From xe In doc.Descendants("DatabaseSettings").Elements()
                                                          Select New SettingObject(xe)).ToList()

        Dim AppSettings As List(Of SettingObject) = (From xe In doc.Descendants("ApplicationSettings").Elements()
                                                     Select New SettingObject(xe)).ToList()
        Dim tmpSingleFormSetting As SingleFormSettingObject

        For Each item As SettingObject In LogSettings

            Dim SetName As String = item.SettingName
            Select Case SetName
                Case "LogLevel"
                    ' The row's typed value is a LogLevel. CInt turns it into its number, and the
                    ' assignment converts it back through the observed setter, which counts down
                    ' during loading.
                    Me.LogLevel = CInt(item.SettingValueObject)
                Case "LogRetentionDays"
                    LogRetentionDays = CInt(item.SettingValueObject)
                Case "LogRetentionFiles"
                    LogRetentionFiles = CInt(item.SettingValueObject)
                Case Else
                    _MyAppLog.WriteLine($"Invalid Log-Setting: {item.SettingName} / {item.SettingValue}  (ignored)", Reflection.MethodBase.GetCurrentMethod.Name.ToString)
                    MsgBox($"Invalid Setting: {item.SettingName} / {item.SettingValue}  (ignored)")
            End Select
        Next

        For Each item As SettingObject In AppSettings

            Dim SetName As String = item.SettingName
            Select Case SetName

                Case "Sound"
                    ' Assigning the text through AppSounds sets the sound flag; only "ON", in any
                    ' letter case, enables it.
                    AppSounds = CType(item.SettingValueObject, String)
                Case Else
                    _MyAppLog.WriteLine($"Invalid App-Setting: {item.SettingName} / {item.SettingValue}  (ignored)", Reflection.MethodBase.GetCurrentMethod.Name.ToString)
                    MsgBox($"Invalid Setting: {item.SettingName} / {item.SettingValue}  (ignored)")
            End Select
        Next

        ' Context geometry is rebuilt from the file. The list is emptied, and the Form rows are
        ' read one by one into a temporary object that is added as soon as all four parts are set.
        tmpSingleFormSetting = New SingleFormSettingObject
        'löschen aller Settings
        allFormSettingObjects.Clear()

        For Each item As SettingObject In FormSettings

            ' Reassigning the same context is allowed, so the three rows of one context fill one
            ' object. If a context has fewer than three rows before the next context starts, the
            ' set-once Context throws. A context still incomplete at the end of the file is never
            ' added.
            tmpSingleFormSetting.Context = item.Context

            Dim SetName As String = item.SettingName
            Select Case SetName

                Case "MainFormLocation"
                    tmpSingleFormSetting.MainFormLocation = CType(item.SettingValueObject, Point)
                Case "MainFormWindowState"
                    tmpSingleFormSetting.MainFormWindowState = CType(item.SettingValueObject, FormWindowState)

                Case "MainFormSize"
                    tmpSingleFormSetting.MainFormSize = CType(item.SettingValueObject, Size)
                Case Else
                    _MyAppLog.WriteLine($"Invalid Form-Setting: {item.SettingName} / {item.SettingValue}  (ignored)", Reflection.MethodBase.GetCurrentMethod.Name.ToString)
                    MsgBox($"Invalid Setting: {item.SettingName} / {item.SettingValue}  (ignored)")
            End Select

            ' Example: the ViewTransactions rows for location, state and size complete the first
            ' object on the third row. It is added, and a fresh object takes the EditConfig rows.
            If tmpSingleFormSetting.AllAttributesSet Then
                allFormSettingObjects.Add(tmpSingleFormSetting)
                tmpSingleFormSetting = New SingleFormSettingObject
            End If
        Next

        For Each item As SettingObject In DatabaseSettings

            Dim SetName As String = item.SettingName
            Select Case SetName
                Case "UserEmailAddress"
                    ' For type "String", CStr returns the file text unchanged, encrypted or not.
                    UserEmailAddress = CStr(item.SettingValueObject)
                Case "AuthenticationToken"
                    AuthenticationToken = CStr(item.SettingValueObject)
                Case "RegistrationStatus"
                    RegistrationStatus = CStr(item.SettingValueObject)
                Case "DbUserName"
                    DbUserName = CStr(item.SettingValueObject)
                Case "DbUserPwd"
                    DbUserPwd = CStr(item.SettingValueObject)
                Case "DbServer"
                    DbServer = CStr(item.SettingValueObject)
                Case "DbCatalog"
                    DbCatalog = CStr(item.SettingValueObject)
                Case "DbConnectionTimeout"
                    DbConnectionTimeout = CInt(item.SettingValueObject)
                Case "DataProvider"
                    DataProvider = CType(item.SettingValueObject, String)
                Case "ServiceOperationStart"
                    ServiceOperationStart = CType(item.SettingValueObject, String)
                Case "ServiceOperationEnd"
                    ServiceOperationEnd = CType(item.SettingValueObject, String)
                Case "ServiceOperationIntervall"
                    ServiceOperationIntervall = CType(item.SettingValueObject, Integer)
                Case Else
                    _MyAppLog.WriteLine($"Invalid DB-Setting: {item.SettingName} / {item.SettingValue}  (ignored)", Reflection.MethodBase.GetCurrentMethod.Name.ToString)
                    MsgBox($"Invalid Setting: {item.SettingName} / {item.SettingValue}  (ignored)")
            End Select
        Next

        ' For LOCAL and AZURE, the four connection values from the file are replaced by fixed
        ' values in the code, so editing them in the file has no effect for those providers.
        If DataProvider = "LOCAL" Then
            DbUserName = "EmBytN/urbTICJXIoMIO39aGepPE1Uoz"
            DbUserPwd = "nME4uScpARGXMpwED+ESW94vCTyv544gBova/S01zFA="
            DbServer = "y0U7GBIEWIqoZ9IZ7tWIvwgLRcU0Taik0Q1uemnczIYK70DAV4BLGRvPnvuh1T1w"
            DbCatalog = "1Oy2FeoeB6aY6ZOK4AWC5yb+2yxfVGcpjDLFOjrWkGMSKNyYKylzAA=="

        End If

        If DataProvider = "AZURE" Then
            DbUserName = "EmBytN/urbTICJXIoMIO39aGepPE1Uoz"
            DbUserPwd = "nME4uScpARGXMpwED+ESW94vCTyv544gBova/S01zFA="
            DbServer = "+Ms2cr59TCUDovr7kGZnKBgDKEBw=E/Bvc/3AqmzqeriMMx0hqc+JA6IQhAbwowtg+bBZdhASIenndy+O9uxvUc="
            DbCatalog = "1Oy2FeoeB6aY6ZOK4AWC5yb+2yxfVGcpjDLFOjrWkGMSKNyYKylzAA=="

        End If
        LogSettings.Clear()
        FormSettings.Clear()
        DatabaseSettings.Clear()
        AppSettings.Clear()

    End Sub
    Private Sub MigrateSettingsVersion17(doc As XDocument)

    End Sub
    ''' <summary>
    ''' Reads a 1.7 file exactly as LoadSettingsVersion18 reads a 1.8 file, including the
    ''' provider-based replacement of the connection values.
    ''' </summary>
    Private Sub LoadSettingsVersion17(doc As XDocument)

        Dim LogSettings As List(Of SettingObject) = (From xe In doc.Descendants("LogSettings").Elements()
                                                     Select New SettingObject(xe)).ToList()

        Dim FormSettings As List(Of SettingObject) = (From xe In doc.Descendants("FormSettings").Elements()
                                                      Select New SettingObject(xe)).ToList()
        Dim DatabaseSettings As List(Of SettingObject) = (From xe In doc.Descendants("DatabaseSettings").Elements()
                                                          Select New SettingObject(xe)).ToList()

        Dim AppSettings As List(Of SettingObject) = (From xe In doc.Descendants("ApplicationSettings").Elements()
                                                     Select New SettingObject(xe)).ToList()
        Dim tmpSingleFormSetting As SingleFormSettingObject

        For Each item As SettingObject In LogSettings

            Dim SetName As String = item.SettingName
            Select Case SetName
                Case "LogLevel"
                    Me.LogLevel = CInt(item.SettingValueObject)
                Case "LogRetentionDays"
                    LogRetentionDays = CInt(item.SettingValueObject)
                Case "LogRetentionFiles"
                    LogRetentionFiles = CInt(item.SettingValueObject)
                Case Else
                    _MyAppLog.WriteLine($"Invalid Log-Setting: {item.SettingName} / {item.SettingValue}  (ignored)", Reflection.MethodBase.GetCurrentMethod.Name.ToString)
                    MsgBox($"Invalid Setting: {item.SettingName} / {item.SettingValue}  (ignored)")
            End Select
        Next

        For Each item As SettingObject In AppSettings

            Dim SetName As String = item.SettingName
            Select Case SetName

                Case "Sound"
                    AppSounds = CType(item.SettingValueObject, String)
                Case Else
                    _MyAppLog.WriteLine($"Invalid App-Setting: {item.SettingName} / {item.SettingValue}  (ignored)", Reflection.MethodBase.GetCurrentMethod.Name.ToString)
                    MsgBox($"Invalid Setting: {item.SettingName} / {item.SettingValue}  (ignored)")
            End Select
        Next

        tmpSingleFormSetting = New SingleFormSettingObject
        'löschen aller Settings
        allFormSettingObjects.Clear()

        For Each item As SettingObject In FormSettings

            tmpSingleFormSetting.Context = item.Context

            Dim SetName As String = item.SettingName
            Select Case SetName

                Case "MainFormLocation"
                    tmpSingleFormSetting.MainFormLocation = CType(item.SettingValueObject, Point)
                Case "MainFormWindowState"
                    tmpSingleFormSetting.MainFormWindowState = CType(item.SettingValueObject, FormWindowState)

                Case "MainFormSize"
                    tmpSingleFormSetting.MainFormSize = CType(item.SettingValueObject, Size)
                Case Else
                    _MyAppLog.WriteLine($"Invalid Form-Setting: {item.SettingName} / {item.SettingValue}  (ignored)", Reflection.MethodBase.GetCurrentMethod.Name.ToString)
                    MsgBox($"Invalid Setting: {item.SettingName} / {item.SettingValue}  (ignored)")
            End Select

            If tmpSingleFormSetting.AllAttributesSet Then
                allFormSettingObjects.Add(tmpSingleFormSetting)
                tmpSingleFormSetting = New SingleFormSettingObject
            End If
        Next

        For Each item As SettingObject In DatabaseSettings

            Dim SetName As String = item.SettingName
            Select Case SetName
                Case "UserEmailAddress"
                    UserEmailAddress = CStr(item.SettingValueObject)
                Case "AuthenticationToken"
                    AuthenticationToken = CStr(item.SettingValueObject)
                Case "RegistrationStatus"
                    RegistrationStatus = CStr(item.SettingValueObject)
                Case "DbUserName"
                    DbUserName = CStr(item.SettingValueObject)
                Case "DbUserPwd"
                    DbUserPwd = CStr(item.SettingValueObject)
                Case "DbServer"
                    DbServer = CStr(item.SettingValueObject)
                Case "DbCatalog"
                    DbCatalog = CStr(item.SettingValueObject)
                Case "DbConnectionTimeout"
                    DbConnectionTimeout = CInt(item.SettingValueObject)
                Case "DataProvider"
                    DataProvider = CType(item.SettingValueObject, String)
                Case "ServiceOperationStart"
                    ServiceOperationStart = CType(item.SettingValueObject, String)
                Case "ServiceOperationEnd"
                    ServiceOperationEnd = CType(item.SettingValueObject, String)
                Case "ServiceOperationIntervall"
                    ServiceOperationIntervall = CType(item.SettingValueObject, Integer)
                Case Else
                    _MyAppLog.WriteLine($"Invalid DB-Setting: {item.SettingName} / {item.SettingValue}  (ignored)", Reflection.MethodBase.GetCurrentMethod.Name.ToString)
                    MsgBox($"Invalid Setting: {item.SettingName} / {item.SettingValue}  (ignored)")
            End Select
        Next

        If DataProvider = "LOCAL" Then
            DbUserName = "EmBytN/urbTICJXIoMIO39aGepPE1Uoz"
            DbUserPwd = "nME4uScpARGXMpwED+ESW94vCTyv544gBova/S01zFA="
            DbServer = "y0U7GBIEWIqoZ9IZ7tWIvwgLRcU0Taik0Q1uemnczIYK70DAV4BLGRvPnvuh1T1w"
            DbCatalog = "1Oy2FeoeB6aY6ZOK4AWC5yb+2yxfVGcpjDLFOjrWkGMSKNyYKylzAA=="

        End If

        If DataProvider = "AZURE" Then
            DbUserName = "EmBytN/urbTICJXIoMIO39aGepPE1Uoz"
            DbUserPwd = "nME4uScpARGXMpwED+ESW94vCTyv544gBova/S01zFA="
            DbServer = "+Ms2cr59TCUDovr7kGZnKBgDKEBw=E/Bvc/3AqmzqeriMMx0hqc+JA6IQhAbwowtg+bBZdhASIenndy+O9uxvUc="
            DbCatalog = "1Oy2FeoeB6aY6ZOK4AWC5yb+2yxfVGcpjDLFOjrWkGMSKNyYKylzAA=="

        End If
        LogSettings.Clear()
        FormSettings.Clear()
        DatabaseSettings.Clear()
        AppSettings.Clear()

    End Sub

    ''' <summary>
    ''' Sets the values that a 1.6 or older grouped file does not carry: provider LOCAL, the
    ''' 08:00:00 to 23:00:00 service window, interval 30 and the LOCAL connection values. It
    ''' overwrites any connection values just loaded from the file.
    ''' </summary>
    Private Sub MigrateSettingsVersion16(doc As XDocument)
        'Attribute, die neu hinzugekommen sind mus default gesetzt werden.

        DataProvider = "LOCAL"
        ServiceOperationStart = "08:00:00"
        ServiceOperationEnd = "23:00:00"
        ServiceOperationIntervall = 30
        DbUserName = "EmBytN/urbTICJXIoMIO39aGepPE1Uoz"
        DbUserPwd = "nME4uScpARGXMpwED+ESW94vCTyv544gBova/S01zFA="
        DbServer = "y0U7GBIEWIqoZ9IZ7tWIvwgLRcU0Taik0Q1uemnczIYK70DAV4BLGRvPnvuh1T1w"
        DbCatalog = "1Oy2FeoeB6aY6ZOK4AWC5yb+2yxfVGcpjDLFOjrWkGMSKNyYKylzAA=="

    End Sub
    ''' <summary>
    ''' Same grouped reading as for 1.8, but its DB loop knows only the account, connection and
    ''' timeout rows. Provider and service rows go to the invalid-setting branch, and
    ''' MigrateSettingsVersion16 supplies those values afterwards.
    ''' </summary>
    Private Sub LoadSettingsVersion16(doc As XDocument)

        Dim LogSettings As List(Of SettingObject) = (From xe In doc.Descendants("LogSettings").Elements()
                                                     Select New SettingObject(xe)).ToList()

        Dim FormSettings As List(Of SettingObject) = (From xe In doc.Descendants("FormSettings").Elements()
                                                      Select New SettingObject(xe)).ToList()
        Dim DatabaseSettings As List(Of SettingObject) = (From xe In doc.Descendants("DatabaseSettings").Elements()
                                                          Select New SettingObject(xe)).ToList()

        Dim AppSettings As List(Of SettingObject) = (From xe In doc.Descendants("ApplicationSettings").Elements()
                                                     Select New SettingObject(xe)).ToList()
        Dim tmpSingleFormSetting As SingleFormSettingObject

        For Each item As SettingObject In LogSettings

            Dim SetName As String = item.SettingName
            Select Case SetName
                Case "LogLevel"
                    Me.LogLevel = CInt(item.SettingValueObject)
                Case "LogRetentionDays"
                    LogRetentionDays = CInt(item.SettingValueObject)
                Case "LogRetentionFiles"
                    LogRetentionFiles = CInt(item.SettingValueObject)
                Case Else
                    _MyAppLog.WriteLine($"Invalid Log-Setting: {item.SettingName} / {item.SettingValue}  (ignored)", Reflection.MethodBase.GetCurrentMethod.Name.ToString)
                    MsgBox($"Invalid Setting: {item.SettingName} / {item.SettingValue}  (ignored)")
            End Select
        Next

        For Each item As SettingObject In AppSettings

            Dim SetName As String = item.SettingName
            Select Case SetName

                Case "Sound"
                    AppSounds = CType(item.SettingValueObject, String)
                Case Else
                    _MyAppLog.WriteLine($"Invalid App-Setting: {item.SettingName} / {item.SettingValue}  (ignored)", Reflection.MethodBase.GetCurrentMethod.Name.ToString)
                    MsgBox($"Invalid Setting: {item.SettingName} / {item.SettingValue}  (ignored)")
            End Select
        Next

        tmpSingleFormSetting = New SingleFormSettingObject
        'löschen aller Settings
        allFormSettingObjects.Clear()

        For Each item As SettingObject In FormSettings

            tmpSingleFormSetting.Context = item.Context

            Dim SetName As String = item.SettingName
            Select Case SetName

                Case "MainFormLocation"
                    tmpSingleFormSetting.MainFormLocation = CType(item.SettingValueObject, Point)
                Case "MainFormWindowState"
                    tmpSingleFormSetting.MainFormWindowState = CType(item.SettingValueObject, FormWindowState)

                Case "MainFormSize"
                    tmpSingleFormSetting.MainFormSize = CType(item.SettingValueObject, Size)
                Case Else
                    _MyAppLog.WriteLine($"Invalid Form-Setting: {item.SettingName} / {item.SettingValue}  (ignored)", Reflection.MethodBase.GetCurrentMethod.Name.ToString)
                    MsgBox($"Invalid Setting: {item.SettingName} / {item.SettingValue}  (ignored)")
            End Select

            If tmpSingleFormSetting.AllAttributesSet Then
                allFormSettingObjects.Add(tmpSingleFormSetting)
                tmpSingleFormSetting = New SingleFormSettingObject
            End If
        Next

        For Each item As SettingObject In DatabaseSettings

            Dim SetName As String = item.SettingName
            Select Case SetName
                Case "UserEmailAddress"
                    UserEmailAddress = CStr(item.SettingValueObject)
                Case "AuthenticationToken"
                    AuthenticationToken = CStr(item.SettingValueObject)
                Case "RegistrationStatus"
                    RegistrationStatus = CStr(item.SettingValueObject)
                Case "DbUserName"
                    DbUserName = CStr(item.SettingValueObject)
                Case "DbUserPwd"
                    DbUserPwd = CStr(item.SettingValueObject)
                Case "DbServer"
                    DbServer = CStr(item.SettingValueObject)
                Case "DbCatalog"
                    DbCatalog = CStr(item.SettingValueObject)
                Case "DbConnectionTimeout"
                    DbConnectionTimeout = CInt(item.SettingValueObject)
                Case Else
                    _MyAppLog.WriteLine($"Invalid DB-Setting: {item.SettingName} / {item.SettingValue}  (ignored)", Reflection.MethodBase.GetCurrentMethod.Name.ToString)
                    MsgBox($"Invalid Setting: {item.SettingName} / {item.SettingValue}  (ignored)")
            End Select
        Next
        LogSettings.Clear()
        FormSettings.Clear()
        DatabaseSettings.Clear()
        AppSettings.Clear()

    End Sub
    ''' <summary>
    ''' Adds a PriceDownload entry with the default geometry 420,120 and 1150x900 when the loaded
    ''' file has none. An existing entry is left as read.
    ''' </summary>
    Private Sub MigrateSettingsVersion15(doc As XDocument)
        Dim isPriceDownload As Boolean = False

        ' Every entry is scanned; one match is enough to skip the addition.
        For Each item As SingleFormSettingObject In allFormSettingObjects
            If item.Context = "PriceDownload" Then
                isPriceDownload = True
            End If
        Next

        If Not isPriceDownload Then
            'Hinzufügen fehlender FormSetting
            Dim singleSettingObj As New SingleFormSettingObject
            singleSettingObj.Context = "PriceDownload"
            singleSettingObj.MainFormLocation = New Point(420, 120)
            singleSettingObj.MainFormSize = New Size(1150, 900)
            singleSettingObj.MainFormWindowState = FormWindowState.Normal

            ' The check passes because all four parts were just assigned.
            If singleSettingObj.AllAttributesSet Then
                allFormSettingObjects.Add(singleSettingObj)
                singleSettingObj = Nothing
            End If
        End If

    End Sub
    ''' <summary>
    ''' Reads a 1.5 file with the same steps as LoadSettingsVersion16; its DB loop likewise has no
    ''' provider or service cases.
    ''' </summary>
    Private Sub LoadSettingsVersion15(doc As XDocument)

        Dim LogSettings As List(Of SettingObject) = (From xe In doc.Descendants("LogSettings").Elements()
                                                     Select New SettingObject(xe)).ToList()

        Dim FormSettings As List(Of SettingObject) = (From xe In doc.Descendants("FormSettings").Elements()
                                                      Select New SettingObject(xe)).ToList()
        Dim DatabaseSettings As List(Of SettingObject) = (From xe In doc.Descendants("DatabaseSettings").Elements()
                                                          Select New SettingObject(xe)).ToList()

        Dim AppSettings As List(Of SettingObject) = (From xe In doc.Descendants("ApplicationSettings").Elements()
                                                     Select New SettingObject(xe)).ToList()
        Dim tmpSingleFormSetting As SingleFormSettingObject

        For Each item As SettingObject In LogSettings

            Dim SetName As String = item.SettingName
            Select Case SetName
                Case "LogLevel"
                    Me.LogLevel = CInt(item.SettingValueObject)
                Case "LogRetentionDays"
                    LogRetentionDays = CInt(item.SettingValueObject)
                Case "LogRetentionFiles"
                    LogRetentionFiles = CInt(item.SettingValueObject)
                Case Else
                    _MyAppLog.WriteLine($"Invalid Log-Setting: {item.SettingName} / {item.SettingValue}  (ignored)", Reflection.MethodBase.GetCurrentMethod.Name.ToString)
                    MsgBox($"Invalid Setting: {item.SettingName} / {item.SettingValue}  (ignored)")
            End Select
        Next

        For Each item As SettingObject In AppSettings

            Dim SetName As String = item.SettingName
            Select Case SetName

                Case "Sound"
                    AppSounds = CType(item.SettingValueObject, String)
                Case Else
                    _MyAppLog.WriteLine($"Invalid App-Setting: {item.SettingName} / {item.SettingValue}  (ignored)", Reflection.MethodBase.GetCurrentMethod.Name.ToString)
                    MsgBox($"Invalid Setting: {item.SettingName} / {item.SettingValue}  (ignored)")
            End Select
        Next

        tmpSingleFormSetting = New SingleFormSettingObject
        'löschen aller Settings
        allFormSettingObjects.Clear()

        For Each item As SettingObject In FormSettings

            tmpSingleFormSetting.Context = item.Context

            Dim SetName As String = item.SettingName
            Select Case SetName

                Case "MainFormLocation"
                    tmpSingleFormSetting.MainFormLocation = CType(item.SettingValueObject, Point)
                Case "MainFormWindowState"
                    tmpSingleFormSetting.MainFormWindowState = CType(item.SettingValueObject, FormWindowState)

                Case "MainFormSize"
                    tmpSingleFormSetting.MainFormSize = CType(item.SettingValueObject, Size)
                Case Else
                    _MyAppLog.WriteLine($"Invalid Form-Setting: {item.SettingName} / {item.SettingValue}  (ignored)", Reflection.MethodBase.GetCurrentMethod.Name.ToString)
                    MsgBox($"Invalid Setting: {item.SettingName} / {item.SettingValue}  (ignored)")
            End Select

            If tmpSingleFormSetting.AllAttributesSet Then
                allFormSettingObjects.Add(tmpSingleFormSetting)
                tmpSingleFormSetting = New SingleFormSettingObject
            End If
        Next

        For Each item As SettingObject In DatabaseSettings

            Dim SetName As String = item.SettingName
            Select Case SetName
                Case "UserEmailAddress"
                    UserEmailAddress = CStr(item.SettingValueObject)
                Case "AuthenticationToken"
                    AuthenticationToken = CStr(item.SettingValueObject)
                Case "RegistrationStatus"
                    RegistrationStatus = CStr(item.SettingValueObject)
                Case "DbUserName"
                    DbUserName = CStr(item.SettingValueObject)
                Case "DbUserPwd"
                    DbUserPwd = CStr(item.SettingValueObject)
                Case "DbServer"
                    DbServer = CStr(item.SettingValueObject)
                Case "DbCatalog"
                    DbCatalog = CStr(item.SettingValueObject)
                Case "DbConnectionTimeout"
                    DbConnectionTimeout = CInt(item.SettingValueObject)
                Case Else
                    _MyAppLog.WriteLine($"Invalid DB-Setting: {item.SettingName} / {item.SettingValue}  (ignored)", Reflection.MethodBase.GetCurrentMethod.Name.ToString)
                    MsgBox($"Invalid Setting: {item.SettingName} / {item.SettingValue}  (ignored)")
            End Select
        Next
        LogSettings.Clear()
        FormSettings.Clear()
        DatabaseSettings.Clear()
        AppSettings.Clear()
    End Sub

    ''' <summary>
    ''' Flat layout: all Setting elements are read, wherever they sit, and applied straight to the
    ''' live properties. Each still needs Context, Name, Type and Value attributes, because
    ''' SettingObject parses them.
    ''' </summary>
    Private Sub LoadSettingsVersion14(doc As XDocument)
        Dim SettingList As List(Of SettingObject) = (From xe In doc.Descendants("Setting")
                                                     Select New SettingObject(xe)).ToList()

        For Each item As SettingObject In SettingList
            Select Case item.SettingName

                Case "MainFormLocation"
                    ' These go through the observed setters. A file with one row each makes six
                    ' assignments, which leaves the countdown at 2, so loading stays silent.
                    MainFormLocation = CType(item.SettingValueObject, Point)

                Case "MainFormWindowState"
                    MainFormWindowState = CType(item.SettingValueObject, FormWindowState)

                Case "MainFormSize"
                    MainFormSize = CType(item.SettingValueObject, Size)

                Case "LogLevel"
                    Me.LogLevel = CInt(item.SettingValueObject)

                Case "LogRetentionDays"
                    LogRetentionDays = CInt(item.SettingValueObject)

                Case "LogRetentionFiles"
                    LogRetentionFiles = CInt(item.SettingValueObject)

                Case Else
                    _MyAppLog.WriteLine($"Invalid Setting: {item.SettingName} / {item.SettingValue}  (ignored)", Reflection.MethodBase.GetCurrentMethod.Name.ToString)
                    MsgBox($"Invalid Setting: {item.SettingName} / {item.SettingValue}  (ignored)")

            End Select
        Next
        SettingList.Clear()


    End Sub

    ''' <summary>
    ''' Same as LoadSettingsVersion14, but unknown rows are only shown in a message box and are not
    ''' logged.
    ''' </summary>
    Private Sub LoadSettingsVersion13(doc As XDocument)
        Dim SettingList As List(Of SettingObject) = (From xe In doc.Descendants("Setting")
                                                     Select New SettingObject(xe)).ToList()

        For Each item As SettingObject In SettingList
            Select Case item.SettingName

                Case "MainFormLocation"
                    MainFormLocation = CType(item.SettingValueObject, Point)

                Case "MainFormWindowState"
                    MainFormWindowState = CType(item.SettingValueObject, FormWindowState)

                Case "MainFormSize"
                    MainFormSize = CType(item.SettingValueObject, Size)

                Case "LogLevel"
                    Me.LogLevel = CInt(item.SettingValueObject)

                Case "LogRetentionDays"
                    LogRetentionDays = CInt(item.SettingValueObject)

                Case "LogRetentionFiles"
                    LogRetentionFiles = CInt(item.SettingValueObject)

                Case Else
                    MsgBox($"Invalid Setting: {item.SettingName} / {item.SettingValue}  (ignored)")

            End Select
        Next
        SettingList.Clear()

    End Sub

    ''' <summary>
    ''' Handles only the window values and LogLevel; a retention row in such a file reaches the
    ''' invalid-setting message.
    ''' </summary>
    Private Sub LoadSettingsVersion12(doc As XDocument)
        Dim SettingList As List(Of SettingObject) = (From xe In doc.Descendants("Setting")
                                                     Select New SettingObject(xe)).ToList()

        For Each item As SettingObject In SettingList
            Select Case item.SettingName

                Case "MainFormLocation"
                    MainFormLocation = CType(item.SettingValueObject, Point)

                Case "MainFormWindowState"
                    MainFormWindowState = CType(item.SettingValueObject, FormWindowState)

                Case "MainFormSize"
                    MainFormSize = CType(item.SettingValueObject, Size)

                Case "LogLevel"
                    Me.LogLevel = CInt(item.SettingValueObject)

                Case Else
                    MsgBox($"Invalid Setting: {item.SettingName} / {item.SettingValue}  (ignored)")

            End Select
        Next
        SettingList.Clear()

    End Sub

    ''' <summary>
    ''' Works on raw XElements and parses values with StringToPoint, StringToSize and
    ''' StringToInteger. The "{X=2048,Y=-32576}" style they read differs from the "x,y" text that
    ''' SettingObject expects. The Type attribute is not read at all.
    ''' </summary>
    Private Sub LoadSettingsVersion11(doc As XDocument)
        Dim SettingList As List(Of XElement) = (From xe In doc.Descendants("Setting")
                                                Select xe).ToList()

        For Each item As XElement In SettingList
            Select Case item.Attribute("Name").Value

                ' Matches the name "MainFormLocaton" exactly as spelled; a row named
                ' "MainFormLocation" goes to the invalid-setting branch.
                Case "MainFormLocaton"
                    MainFormLocation = StringToPoint(item.Attribute("Value").Value)

                Case "MainFormWindowState"
                    ' The stored window state is not read; every 1.1 file yields Normal.
                    MainFormWindowState = FormWindowState.Normal

                Case "MainFormSize"
                    MainFormSize = StringToSize(item.Attribute("Value").Value)

                Case "LogLevel"
                    ' The level is stored as a number and cast to LogLevel without checking that
                    ' it is a defined member.
                    Me.LogLevel = CType(StringToInteger(item.Attribute("Value").Value), LogLevel)

                Case Else
                    MsgBox($"Invalid Setting: {item.Attribute("Name").Value} / {item.Attribute("Value").Value}  (ignored)")

            End Select
        Next
        SettingList.Clear()

    End Sub

    Private Sub LoadSettingsVersion10(doc As XDocument)
    End Sub

#End Region


    ''' <summary>
    ''' Trace for "{X=2048,Y=-32576}": splitting on the comma gives "{X=2048" and "Y=-32576}".
    ''' Removing the braces leaves "X=2048" and "Y=-32576", and the parts after "=" give Point(2048,
    ''' -32576). Text without a comma or "=" throws IndexOutOfRangeException.
    ''' </summary>
    Private Function StringToPoint(value As String) As Point
        '"{X=2048,Y=-32576}"
        Dim strX = value.Split(","c)(0).Replace("{", "")
        Dim strY = value.Split(","c)(1).Replace("}", "")

        Dim x As String = strX.Split("="c)(1)

        Dim y As String = strY.Split("="c)(1)

        Return New Point(CInt(x), CInt(y))
    End Function
    ''' <summary>
    ''' Same steps as StringToPoint: "{Width=2048,Height=1024}" becomes Size(2048, 1024). The names
    ''' before "=" are not checked, only their order.
    ''' </summary>
    Private Function StringToSize(value As String) As Size
        '"{Width=2048,Height=1024}"
        Dim strX = value.Split(","c)(0).Replace("{", "")
        Dim strY = value.Split(","c)(1).Replace("}", "")

        Dim x As String = strX.Split("="c)(1)

        Dim y As String = strY.Split("="c)(1)

        Return New Size(CInt(x), CInt(y))
    End Function
    ''' <summary>
    ''' Konvertieren string / ganz Zahl in Integer
    ''' </summary>
    ''' <param name="value">string / integer</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function StringToInteger(value As String) As Integer
        ' Integer.Parse throws FormatException or OverflowException instead of returning a
        ' fallback, so one bad 1.1 log level stops the load.
        Return Integer.Parse(value)
    End Function
    ''' <summary>
    ''' Konvertieren string / integer (0-... in FormWindowState
    ''' </summary>
    ''' <param name="value">string</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function StringToWindowState(value As String) As FormWindowState
        ' Accepts a member name or its numeric text; anything else throws ArgumentException.
        Return CType([Enum].Parse(GetType(FormWindowState), value), FormWindowState)
    End Function


#Region "Validations & Datenvalidiation"
    ''' <summary>
    ''' Alle sinnvollen Tests aller Attribute
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Validate()
    End Sub

    ''' <summary>
    ''' Raised by NotifyPropertyChanged only for the six observed properties, only after the
    ''' countdown, and only for real changes.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Set by any notified change and cleared by ResetAllChanged, which every
    ''' SaveApplicationSettings runs. With AutoSaveChanges on, it is therefore False again by the
    ''' time PropertyChanged is raised.
    ''' </summary>
    Private _HasChanges As Boolean = False

    Public ReadOnly Property HasChanges As Boolean
        Get
            Return _HasChanges
        End Get
    End Property
    ''' <summary>
    ''' Central step for observed changes: marks HasChanges, saves when AutoSaveChanges is on, then
    ''' raises PropertyChanged. Handlers therefore see the file already written.
    ''' </summary>
    Public Sub NotifyPropertyChanged(PropertyName As String)

        'Bei attribute-Change - PropertyChanged-Event mit spezieller Name senden
        'Im Property-ProRtes NotifyPropertyChanged() auf...CHANGED setzen, wenn nicht Ergänzung "Changed" muss entfernt werden
        If Not (PropertyName.Contains("Changed")) Then


            'Bei notify in property sagen, dass Attribute geändert wurden
            If PropertyName <> "" Then
                _HasChanges = True
            End If

            ' Saves the whole file on each change. ResetAllChanged runs here as well as at the end
            ' of the save, so all flags are cleared before the event is raised.
            If AutoSaveChanges Then
                SaveApplicationSettings()
                ResetAllChanged()
            End If

            ' The event goes out after any save, so a handler that assigns another observed
            ' property starts a new notify-and-save cycle of its own.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))


        End If
    End Sub

    ''' <summary>
    ''' Clears the six Changed flags and HasChanges. The flag setters notify under names containing
    ''' "Changed", which NotifyPropertyChanged ignores, so this raises nothing and saves nothing.
    ''' </summary>
    Public Sub ResetAllChanged()
        MainFormLocationChanged = False
        MainFormSizeChanged = False
        MainFormWindowStateChanged = False
        LogLevelChanged = False
        LogRetentionDaysChanged = False
        LogRetentionFilesChanged = False
        _HasChanges = False
    End Sub

#End Region


#Region "Validations & Business Rules Implementations"

    ''' <summary>
    ''' Liste in der die Fehler gesammelt werden
    ''' </summary>
    ''' <remarks></remarks>
    Private _Errors As New Dictionary(Of String, String)

    ''' <summary>
    ''' Gibt an, ob ein Fehler existiert
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property HasErrors As Boolean
        Get
            ' True as long as any SetError text is still recorded; observed setters and
            ' ResetAllErrors remove entries.
            Return _Errors.Count <> 0
        End Get
    End Property

    ''' <summary>
    ''' Complete Object Validation
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property [Error] As String Implements IDataErrorInfo.Error
        Get
            ' The object-level error text is always empty; per-property texts come only through
            ' Item.
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Lookup by property name for data binding. A name with no recorded error returns an empty
    ''' string instead of throwing.
    ''' </summary>
    Public ReadOnly Property Item(ColumnName As String) As String Implements IDataErrorInfo.Item
        Get

            If (_Errors.ContainsKey(ColumnName)) Then
                Return _Errors(ColumnName)
            End If

            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Resets alle Validations
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ResetAllErrors()
        ' Removes every recorded text at once, so HasErrors is False afterwards until SetError
        ' adds a new one.
        _Errors.Clear()
    End Sub

    ''' <summary>
    ''' Setzt Fehler oder setzt ihn rück für einzelne Attribute
    ''' </summary>
    ''' <param name="AttributeName"></param>
    ''' <param name="ErrorText"></param>
    ''' <remarks></remarks>
    Public Sub SetError(AttributeName As String, ErrorText As String)
        ' A text that is empty or only spaces removes the entry; any other text adds or replaces
        ' it. A Nothing text throws at Trim.
        If ErrorText.Trim = "" Then
            _Errors.Remove(AttributeName)
        Else
            If _Errors.ContainsKey(AttributeName) Then
                _Errors.Item(AttributeName) = ErrorText
            Else
                _Errors.Add(AttributeName, ErrorText)

            End If

        End If

    End Sub
#End Region


End Class
End Namespace
