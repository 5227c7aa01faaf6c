Imports CfdDataLoaderSys.AppController

''' <summary>
''' These tests run ApplicationSettings against the settings file in the user's own data folder.
''' Each test deletes that file first, so no state carries from one test to the next.
''' </summary>
Public Class ApplicationSettingsTests

    <Fact>
    Public Sub FirstStartWritesTheDefaultsAndReadsThemBack()
        ' With no file present, the constructor takes its first-start path and writes the
        ' defaults.
        DeleteSettingsFile()
        Dim Paths As New ApplicationPfade
        Dim Settings As New ApplicationSettings(NewLog(), Paths)

        ' The version is read from the file on disk, so this shows that the constructor itself
        ' writes the file, not only the object.
        Assert.Equal("1.8", XDocument.Load(Paths.UserAppSettingsFilename).Root.Attribute("Version").Value)
        Assert.Equal("LOCAL", Settings.DataProvider)
        Assert.Equal("08:00:00", Settings.ServiceOperationStart)
        Assert.Equal("23:00:00", Settings.ServiceOperationEnd)
        Assert.Equal(30, Settings.ServiceOperationIntervall)
        Assert.Equal(30, Settings.LogRetentionDays)
        Assert.True(Settings.SoundsEnabled)
        ' RegistrationStatus is held encrypted. Only decrypting it with Key gives the plain
        ' status.
        Assert.Equal("Unregistered", New EncryptionServices(Key).DecryptData(Settings.RegistrationStatus))
        ' Window values are kept per Context, and setting it chooses which form's values the next
        ' reads return. The defaults differ by form: ViewTransactions gets 1550x690, EditConfig
        ' 1200x900 and PriceDownload 1150x900.
        Settings.Context = "ViewTransactions"
        Assert.Equal(New Size(1550, 690), Settings.MainFormSize)
        Assert.Equal(New Point(350, 340), Settings.MainFormLocation)
    End Sub

    <Fact>
    Public Sub Version16FileIsMigratedKeepingItsValuesAndAddingTheNewDefaults()
        ' Every value in this 1.6 file differs from its default (retention 12 against 30, Sound
        ' OFF, timeout 45), so each assertion shows the value was kept rather than reset.
        DeleteSettingsFile()
        Dim Paths As New ApplicationPfade
        Dim Email As String = New EncryptionServices(Key).EncryptData("trader@example.test")
        Dim Doc = <?xml version="1.0" encoding="UTF-8" standalone="yes"?>
                  <Document Version="1.6">
                      <ApplicationSettings>
                          <Setting Context="Global" Name="Sound" Value="OFF" Type="String"/>
                      </ApplicationSettings>
                      <LogSettings>
                          <Setting Context="Global" Name="LogRetentionDays" Value="12" Type="Integer"/>
                          <Setting Context="Global" Name="LogRetentionFiles" Value="4" Type="Integer"/>
                      </LogSettings>
                      <FormSettings>
                          <Setting Context="EditConfig" Name="MainFormLocation" Value="111,222" Type="Point"/>
                          <Setting Context="EditConfig" Name="MainFormWindowState" Value="Maximized" Type="FormWindowState"/>
                          <Setting Context="EditConfig" Name="MainFormSize" Value="800,600" Type="Size"/>
                      </FormSettings>
                      <DatabaseSettings>
                          <Setting Context="Global" Name="UserEmailAddress" Value=<%= Email %> Type="String"/>
                          <Setting Context="Global" Name="AuthenticationToken" Value=<%= Email %> Type="String"/>
                          <Setting Context="Global" Name="RegistrationStatus" Value=<%= Email %> Type="String"/>
                          <Setting Context="Global" Name="DbConnectionTimeout" Value="45" Type="Integer"/>
                      </DatabaseSettings>
                  </Document>
        ' The document is written to the path the constructor reads, so the next construction
        ' finds a 1.6 file and migrates it.
        Doc.Save(Paths.UserAppSettingsFilename)

        Dim Settings As New ApplicationSettings(NewLog(), Paths)

        Assert.Equal("1.8", XDocument.Load(Paths.UserAppSettingsFilename).Root.Attribute("Version").Value)
        Assert.Equal(12, Settings.LogRetentionDays)
        Assert.Equal(4, Settings.LogRetentionFiles)
        Assert.False(Settings.SoundsEnabled)
        Assert.Equal(Email, Settings.UserEmailAddress)
        Assert.Equal(45, Settings.DbConnectionTimeout)
        ' The 1.6 file has no DataProvider and no service schedule, so those entries get their
        ' first-start defaults.
        Assert.Equal("LOCAL", Settings.DataProvider)
        Assert.Equal("08:00:00", Settings.ServiceOperationStart)
        Assert.Equal(30, Settings.ServiceOperationIntervall)
        Settings.Context = "EditConfig"
        Assert.Equal(New Point(111, 222), Settings.MainFormLocation)
        Assert.Equal(FormWindowState.Maximized, Settings.MainFormWindowState)
        Assert.Equal(New Size(800, 600), Settings.MainFormSize)
    End Sub

    <Fact>
    Public Sub Version15FileIsMigratedKeepingItsValuesAndAddingTheLaterEntries()
        DeleteSettingsFile()
        Dim Paths As New ApplicationPfade
        Dim Email As String = New EncryptionServices(Key).EncryptData("trader@example.test")
        ' This 1.5 file lacks LogRetentionFiles and DbConnectionTimeout, which the 1.6 file above
        ' has.
        Dim Doc = <?xml version="1.0" encoding="UTF-8" standalone="yes"?>
                  <Document Version="1.5">
                      <ApplicationSettings>
                          <Setting Context="Global" Name="Sound" Value="OFF" Type="String"/>
                      </ApplicationSettings>
                      <LogSettings>
                          <Setting Context="Global" Name="LogRetentionDays" Value="12" Type="Integer"/>
                      </LogSettings>
                      <FormSettings>
                          <Setting Context="EditConfig" Name="MainFormLocation" Value="35,25" Type="Point"/>
                          <Setting Context="EditConfig" Name="MainFormWindowState" Value="Normal" Type="FormWindowState"/>
                          <Setting Context="EditConfig" Name="MainFormSize" Value="880,640" Type="Size"/>
                      </FormSettings>
                      <DatabaseSettings>
                          <Setting Context="Global" Name="UserEmailAddress" Value=<%= Email %> Type="String"/>
                          <Setting Context="Global" Name="AuthenticationToken" Value=<%= Email %> Type="String"/>
                          <Setting Context="Global" Name="RegistrationStatus" Value=<%= Email %> Type="String"/>
                      </DatabaseSettings>
                  </Document>
        Doc.Save(Paths.UserAppSettingsFilename)
        Dim Log As ApplicationTraceListener = NewLog()

        Dim Settings As New ApplicationSettings(Log, Paths)

        Assert.Equal("1.8", XDocument.Load(Paths.UserAppSettingsFilename).Root.Attribute("Version").Value)
        ' The log line names the source version, so a 1.5 file is reported as 1.5 even though it
        ' passes through the later steps to reach 1.8.
        Assert.Contains("Settings Version 1.5 successfully migrated to current version.", ReadLog(Log))
        Assert.Equal(12, Settings.LogRetentionDays)
        Assert.False(Settings.SoundsEnabled)
        Assert.Equal(Email, Settings.RegistrationStatus)
        Assert.Equal("LOCAL", Settings.DataProvider)
        Assert.Equal("23:00:00", Settings.ServiceOperationEnd)
        ' The file has no timeout, so it is given 20, unlike the 45 kept from the 1.6 file.
        Assert.Equal(20, Settings.DbConnectionTimeout)
        Settings.Context = "EditConfig"
        Assert.Equal(New Point(35, 25), Settings.MainFormLocation)
        Assert.Equal(New Size(880, 640), Settings.MainFormSize)
        ' The file has no PriceDownload context, so that context gets its default 1150x900, while
        ' EditConfig keeps 880x640 from the file.
        Settings.Context = "PriceDownload"
        Assert.Equal(New Size(1150, 900), Settings.MainFormSize)
    End Sub

    <Fact>
    Public Sub FlatVersion14FileIsMigratedOntoTheFirstStartDefaults()
        DeleteSettingsFile()
        Dim Paths As New ApplicationPfade
        ' In 1.4 the Setting elements sit directly under Document, with no sections, and every one
        ' is in the Global context.
        Dim Doc = <?xml version="1.0" encoding="UTF-8" standalone="yes"?>
                  <Document Version="1.4">
                      <Setting Context="Global" Name="MainFormLocation" Value="35,25" Type="Point"/>
                      <Setting Context="Global" Name="MainFormWindowState" Value="Normal" Type="FormWindowState"/>
                      <Setting Context="Global" Name="MainFormSize" Value="880,640" Type="Size"/>
                      <Setting Context="Global" Name="LogRetentionDays" Value="12" Type="Integer"/>
                  </Document>
        Doc.Save(Paths.UserAppSettingsFilename)

        ' Migrated is never read. Building it only makes the constructor migrate and rewrite the
        ' file, so Reloaded then reads a 1.8 file.
        Dim Migrated As New ApplicationSettings(NewLog(), Paths)

        Dim Reloaded As New ApplicationSettings(NewLog(), Paths)
        Assert.Equal("1.8", XDocument.Load(Paths.UserAppSettingsFilename).Root.Attribute("Version").Value)
        Assert.Equal(12, Reloaded.LogRetentionDays)
        ' Sound is absent from the 1.4 file, so it comes back on, as it does on a first start.
        Assert.True(Reloaded.SoundsEnabled)
        Assert.Equal("Unregistered", New EncryptionServices(Key).DecryptData(Reloaded.RegistrationStatus))
        Assert.Equal("LOCAL", Reloaded.DataProvider)
        Reloaded.Context = "EditConfig"
        ' The flat file's window values were Global, not EditConfig, so EditConfig shows its
        ' default 1200x900 instead of the file's 880x640.
        Assert.Equal(New Size(1200, 900), Reloaded.MainFormSize)
    End Sub

    <Fact>
    Public Sub WindowOfAFormContextSurvivesSaveAndReload()
        DeleteSettingsFile()
        Dim Paths As New ApplicationPfade
        Dim Settings As New ApplicationSettings(NewLog(), Paths)
        Settings.Context = "UploadTransactions"
        Settings.MainFormLocation = New Point(77, 88)
        Settings.MainFormSize = New Size(640, 480)
        Settings.MainFormWindowState = FormWindowState.Maximized
        ' The property setters only change the object in memory. This call is what writes them to
        ' the file.
        Settings.SaveApplicationSettings()

        ' A new instance reads the file again, so equal values here prove the save rather than the
        ' first object's memory.
        Dim Reloaded As New ApplicationSettings(NewLog(), Paths)
        Reloaded.Context = "UploadTransactions"
        Assert.Equal(New Point(77, 88), Reloaded.MainFormLocation)
        Assert.Equal(New Size(640, 480), Reloaded.MainFormSize)
        Assert.Equal(FormWindowState.Maximized, Reloaded.MainFormWindowState)
        ' Saving one context leaves the other contexts at their defaults.
        Reloaded.Context = "EditConfig"
        Assert.Equal(New Size(1200, 900), Reloaded.MainFormSize)
    End Sub

End Class
