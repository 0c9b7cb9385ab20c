Imports System.IO
Imports Microsoft.Win32

Public Class ElementsTests
    Private Shared Sub Click(c As Control, text As String)
        Agent.Raise(Agent.Find(Of Button)(c).First(Function(b) b.Text = text), "OnClick", EventArgs.Empty)
    End Sub

    Private Shared Function Element(Of T)(f As Form) As T
        Return Agent.Elements(f).OfType(Of T)().First()
    End Function

    Private Shared Sub Run(element As RunnableElement, start As Action)
        Dim done As Boolean
        AddHandler element.Stopped, Sub() done = True
        start()
        ProgramRun.WaitFor(Function()
                               Application.DoEvents()
                               Return done
                           End Function, "the run")
    End Sub

    Private Shared Function Pick(element As Control, item As String) As Object
        Agent.Find(Of ComboBox)(element)(0).SelectedItem = item
        Return Nothing
    End Function

    <Fact>
    Public Sub ChosenLanguageGivesItsCaptionsAtTheNextStart()
        Dim home As String = ProgramRun.NewHome()
        Dim folder As String = Directory.CreateDirectory(Path.Combine(home, "config", "Security", "Languages")).FullName
        File.WriteAllLines(Path.Combine(folder, "test.lng"), {"1084=Start", "1085=Welcome"})
        Using run As New ProgramRun(home)
            Assert.Equal("[1084]", run.Agent.Run(Function(f) Agent.Field(Of ScanPage())(f, "scanPages")(0).Text))
            run.Agent.Run(Function(f) Pick(Element(Of LanguageElement)(f), "test"))
            run.Close()
        End Using
        Using run As New ProgramRun(home)
            Assert.Equal("Start Welcome", run.Agent.Run(Function(f) Agent.Field(Of ScanPage())(f, "scanPages")(0).Text & " " & Agent.Field(Of ScanPage())(f, "scanPages")(0).MenuButtons(0).Caption))
        End Using
    End Sub

    <Fact>
    Public Sub ThemeColourShowsOnTheMainPanelAtTheNextStart()
        Dim home As String = ProgramRun.NewHome()
        Using run As New ProgramRun(home)
            run.Agent.Run(Function(f) Pick(Element(Of ThemeElement)(f), "Honeydew"))
            run.Close()
        End Using
        Using run As New ProgramRun(home)
            Assert.Equal(Color.Honeydew.ToArgb(), run.Agent.Run(Function(f) Agent.Field(Of Panel)(f, "panel1").BackColor.ToArgb()))
        End Using
    End Sub

    <Theory>
    <InlineData("9.0.1", "update available")>
    <InlineData("5.0", "up to date")>
    Public Sub WelcomeLinkChecksTheUpdateFile(newest As String, said As String)
        Dim file As String = Path.Combine(ProgramRun.NewHome(), "update.txt")
        IO.File.WriteAllText(file, newest & vbLf)
        Using run As New ProgramRun(settings:=New Dictionary(Of String, String) From {{"UpdateAddress", file}})
            run.Agent.Post(Sub(f) Agent.Follow(Agent.Find(Of LinkLabel)(Element(Of WelcomeElement)(f))(1)))
            Dim answer As Func(Of Form, Object) = Function(f) Agent.Find(Of Label)(Element(Of UpdateElement)(f))(0).Text
            ProgramRun.WaitFor(Function() CStr(run.Agent.Run(answer)) <> "", "the answer")
            Assert.Equal("5.1.0.0 / " & newest & ": " & said, run.Agent.Run(answer))
        End Using
    End Sub

    <Fact>
    Public Sub WelcomeLinkMakesTheShortcutOnTheDesktop()
        Dim desktop As String = Path.Combine(ProgramRun.NewHome(), "Desktop")
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", desktop)
        Using run As New ProgramRun()
            run.Agent.Post(Sub(f) Agent.Follow(Agent.Find(Of LinkLabel)(Element(Of WelcomeElement)(f))(2)))
            ProgramRun.WaitFor(Function() File.Exists(Path.Combine(desktop, "Security.lnk")), "the shortcut")
        End Using
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", Nothing)
        Assert.EndsWith(Path.DirectorySeparatorChar & "Security.exe", File.ReadAllText(Path.Combine(desktop, "Security.lnk")))
    End Sub

    <Fact>
    Public Sub WelcomeAndHeaderLinesTellProgramLicenceComputerAndUser()
        Assert.Equal({"Security 5.1.0.0", StartupHelper.LicenceState(), "[1090]", "[1092]", "[1096]"}, Agent.Find(Of Label)(New WelcomeElement()).Select(Function(l) l.Text))
        Dim header As String = New HeaderElement().Text
        For Each part As String In {Environment.MachineName, Environment.OSVersion.VersionString, Environment.UserName}
            Assert.Contains(part, header)
        Next
    End Sub

    <Fact>
    Public Sub RunValueIsSetAndCleared()
        Using run As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Run")
            run.DeleteValue("Security", False)
        End Using
        Dim value As Func(Of Object) = Function() Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Run", "Security", Nothing)
        Dim box As CheckBox = Agent.Find(Of CheckBox)(New InstallElement())(0)
        box.Checked = True
        Assert.Equal("""" & GetType(InstallElement).Assembly.Location & """", value())
        Assert.True(Agent.Find(Of CheckBox)(New InstallElement())(0).Checked)
        box.Checked = False
        Assert.Null(value())
    End Sub

    <Fact>
    Public Sub PrivacyClearEmptiesTheDashboardAndTheErrorLog()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", ProgramRun.NewHome())
        Dim panel As New MainPanel()
        EventJournal.Attach(panel)
        EventJournal.Write(New JournalEntry("test", JournalLevel.Error, "title", "text"))
        File.WriteAllText(ErrorReporter.LogPath, "error")
        Click(New PrivacyElement(), "Clear")
        Assert.Equal(0, panel.GetItemCount())
        Assert.False(File.Exists(ErrorReporter.LogPath))
    End Sub

    <Fact>
    Public Sub InstalledProgramIsListedAndItsUninstallCommandRun()
        Dim name As String = "test-" & Guid.NewGuid().ToString("N"), key As String = "Software\Microsoft\Windows\CurrentVersion\Uninstall\" & name
        Dim marker As String = Path.Combine(ProgramRun.NewHome(), "uninstalled")
        Using entry As RegistryKey = Registry.CurrentUser.CreateSubKey(key)
            entry.SetValue("DisplayName", name)
            entry.SetValue("UninstallString", "touch " & marker)
        End Using
        Dim element As New InstallerElement()
        Assert.True(element.RequiresLoading())
        element.LoadContent()
        Registry.CurrentUser.DeleteSubKey(key)
        Assert.False(element.RequiresLoading())
        Agent.Find(Of ListBox)(element)(0).SelectedItem = name
        Click(element, "Uninstall")
        Assert.True(File.Exists(marker))
    End Sub

    <Fact>
    Public Sub CleanerDeletesTheCheckedFilesAndTheUncheckedOneStaysUnchecked()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", ProgramRun.NewHome())
        Dim folder As String = ProgramRun.NewHome()
        For Each file As String In {"a", "b", "c"}
            IO.File.WriteAllText(Path.Combine(folder, file), file)
        Next
        Dim panel As New MainPanel()
        EventJournal.Attach(panel)
        Dim cleaner As New ActionElementIn() With {.Folder = folder}
        Run(cleaner, AddressOf cleaner.StartRun)
        Dim list As ListView = Agent.Find(Of ListView)(cleaner)(0)
        Assert.Equal(3, list.CheckedItems.Count)
        list.Items(Path.Combine(folder, "b")).Checked = False
        Run(cleaner, Sub() Click(cleaner, "Delete"))
        Assert.Equal({"b"}, Directory.GetFiles(folder).Select(AddressOf Path.GetFileName))
        Assert.Equal(1, panel.GetItemCount())
        Dim again As New ActionElementIa() With {.Folder = folder}
        Run(again, AddressOf again.StartRun)
        Assert.False(Agent.Find(Of ListView)(again)(0).Items(0).Checked)
    End Sub

    <Fact>
    Public Sub TrGivesTheLanguagesTextElseTheTextElseTheIdInBrackets()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", ProgramRun.NewHome())
        Directory.CreateDirectory(Localizator.SG.Folder)
        File.WriteAllLines(Path.Combine(Localizator.SG.Folder, "x.lng"), {"7=seven", "no id", "8=a=b"})
        Localizator.SG.Load("x")
        Assert.Equal({"seven", "a=b", "given", "[9]"}, {Localizator.SG.Tr("given", 7), Localizator.SG.Tr("", 8), Localizator.SG.Tr("given", 9), Localizator.SG.Tr("", 9)})
        Localizator.SG.Load("missing")
        Assert.Equal("[7]", Localizator.SG.Tr("", 7))
    End Sub
End Class
