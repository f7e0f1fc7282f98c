' App: settings, session and speaker. One class, because options, user and Refresh hold Shared state.
Public Class SettingsTests
    ''' <summary>
    ''' Registry key under the current user where options stores values such as WidthTabNormal, as
    ''' text.
    ''' </summary>
    Const Root As String = "Software\LorsaVex\Clouds"
    Const ZoneKey As String = "Software\Microsoft\Windows\CurrentVersion\Internet Settings"

    ''' <summary>
    ''' Deletes the named values, creating the key if it is absent; DeleteValue with False ignores
    ''' names that are not there.
    ''' </summary>
    Private Shared Sub Forget(ByVal key As String, ParamArray names() As String)
        Using k = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(key)
            For Each n In names
                k.DeleteValue(n, False)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub RegistrySettingsGiveDefaultsByKindAndKeepWhatIsSet()
        ' With these values gone, init falls back on defaults that differ by kind: 1000, True,
        ' False and an empty string.
        Forget(Root, "WidthTabNormal", "HidePanels", "ScreenMax", "LastUserName")
        options.init()
        Assert.Equal(1000L, options.WidthTabNormal)
        Assert.True(options.HidePanels)
        Assert.False(options.ScreenMax)
        Assert.Equal("", options.LastUserName)

        ' Setters write straight to the registry: the stored text is already "640" before the next
        ' init reads it back.
        options.WidthTabNormal = 640
        options.HidePanels = False
        options.LastUserName = "anna"
        options.init()
        Assert.Equal("640", ClsRegistry.RegValue(Microsoft.Win32.RegistryHive.CurrentUser, Root, "WidthTabNormal"))
        Assert.Equal(640L, options.WidthTabNormal)
        Assert.False(options.HidePanels)
        Assert.Equal("anna", options.LastUserName)
    End Sub

    ' As the program's start: the registry names the database, whose row ID = 1 holds the table settings.
    Private Shared Sub StartWithFreshDatabase()
        ' The second init is the one that loads the table settings, from the database setCon has
        ' just connected.
        options.init()
        options.ConnectionDatabase = TestDatabase.Create()
        options.setCon(Crm.ClsGlobal.ConnectionDatabase())
        options.init()
    End Sub

    <Fact>
    Public Sub TableSettingsComeFromTheNamedDatabaseAndMissingOnesGiveDefaults()
        StartWithFreshDatabase()
        options.WelcomeMessage = "hello"
        options.HistoryKeep = False
        options.ViewContacts = 5
        options.init()
        Assert.Equal("hello", options.WelcomeMessage)
        Assert.False(options.HistoryKeep)

        ' A new database has no saved values, so the defaults return: empty text, True and 0.
        StartWithFreshDatabase()
        Assert.Equal("", options.WelcomeMessage)
        Assert.True(options.HistoryKeep)
        Assert.Equal(0L, options.ViewContacts)
    End Sub

    <Fact>
    Public Sub SpeakSpeaksOnlyWhenSoundIsOn()
        StartWithFreshDatabase()
        Dim spoken As IEnumerable(Of String) = System.Speech.Synthesis.SpeechSynthesizer.Spoken
        ' A fresh database leaves Sound off, so this first call must not reach the synthesizer.
        speaker.Speak("sound off")
        options.Sound = True
        speaker.Speak("sound on")
        Assert.DoesNotContain("sound off", spoken)
        Assert.Contains("sound on", spoken)
    End Sub

    <Fact>
    Public Sub SettingUserIdRecordsLastUser()
        options.init()
        Dim id = Guid.NewGuid()
        ' Setting UserID also records LastUser, which survives a reload by init.
        user.UserID = id
        options.init()
        Assert.Equal(id.ToString, options.LastUser)
        Assert.Equal(id, user.UserID)
    End Sub

    <Fact>
    Public Sub AllRefreshRaisesTheViewFlags()
        Refresh.Refresh_Users = False
        Refresh.Refresh_RssFeed = False
        Refresh.AllRefresh()
        Assert.True(Refresh.Refresh_Users)
        Assert.True(Refresh.Refresh_RssFeed)
    End Sub

    <Fact>
    Public Sub SecureSwitchesZoneWarningOffAndBack()
        Dim before = Secure.getState()
        ClsRegistry.WriteToRegistry(Microsoft.Win32.RegistryHive.CurrentUser, ZoneKey, "WarnonZoneCrossing", 1)
        Try
            ' SetOff returns the value it found and writes "0"; that value is kept in the Shared
            ' OriginalState, which a separate Secure instance then restores.
            Secure.OriginalState = New Secure().SetOff()
            Assert.Equal("1", Secure.OriginalState)
            Assert.Equal("0", Secure.getState())
            Call New Secure().SetToOriginal()
            Assert.Equal("1", Secure.getState())
        Finally
            ' getState gives Nothing when the value was absent; in that case the value is deleted
            ' again instead of written back.
            If before Is Nothing Then Forget(ZoneKey, "WarnonZoneCrossing") Else ClsRegistry.WriteToRegistry(Microsoft.Win32.RegistryHive.CurrentUser, ZoneKey, "WarnonZoneCrossing", CInt(before))
        End Try
    End Sub
End Class
