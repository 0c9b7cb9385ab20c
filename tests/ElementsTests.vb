Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' Steps that touch forms run on the program's UI thread through Agent.Run or Agent.Post, so the
''' Shared helpers take the main form as their argument.
''' </summary>
Public Class ElementsTests
    Private Shared Sub Click(c As Control, text As String)
        ' It raises OnClick by reflection on the first button, at any depth, whose text matches
        ' exactly, as a user's click does.
        Agent.Raise(Agent.Find(Of Button)(c).First(Function(b) b.Text = text), "OnClick", EventArgs.Empty)
    End Sub

    Private Shared Function Element(Of T)(f As Form) As T
        ' It returns the first element of that type over every page's entries, in page order.
        Return Agent.Elements(f).OfType(Of T)().First()
    End Function

    Private Shared Function Pick(element As Control, item As String) As Object
        Agent.Find(Of ComboBox)(element)(0).SelectedItem = item
        ' It returns Nothing so that it fits Agent.Run's Func(Of Form, Object).
        Return Nothing
    End Function

    <Fact>
    Public Sub ChosenLanguageAndThemeShowAtTheNextStart()
        Dim home As String = ProgramRun.NewHome()
        ' XDG_CONFIG_HOME is home/config, so this is the folder where the program looks for
        ' language files.
        Dim folder As String = Directory.CreateDirectory(Path.Combine(home, "config", "Security", "Languages")).FullName
        ' A line with no "=" and a value that holds "=" test the parsing: the value keeps
        ' everything after the first "=".
        File.WriteAllLines(Path.Combine(folder, "test.lng"), {"1084=Start", "no id", "1085=Wel=come"})
        Using run As New ProgramRun(home)
            ' Before any language is chosen, the page title is the bare id in brackets.
            Assert.Equal("[1084]", run.Agent.Run(Function(f) Agent.Page(f, 0).Text))
            run.Agent.Run(Function(f) Pick(Element(Of LanguageElement)(f), "test"))
            run.Agent.Run(Function(f) Pick(Element(Of ThemeElement)(f), "Honeydew"))
            ' Closing saves both choices for the next start in this home.
            run.Close()
        End Using
        Using run As New ProgramRun(home)
            Assert.Equal("Start Wel=come", run.Agent.Run(Function(f) Agent.Page(f, 0).Text & " " & Agent.Page(f, 0).MenuButtons(0).Caption))
            Assert.Equal(Color.Honeydew.ToArgb(), run.Agent.Run(Function(f) Agent.Field(Of Panel)(f, "panel1").BackColor.ToArgb()))
        End Using
    End Sub

    <Theory>
    <InlineData("9.0.1", "update available")>
    <InlineData("5.0", "up to date")>
    Public Sub UpdateCheckSaysWhetherTheUpdateFileIsNewer(newest As String, said As String)
        Dim file As String = Path.Combine(ProgramRun.NewHome(), "update.txt")
        IO.File.WriteAllText(file, newest & vbLf)
        Using run As New ProgramRun(setting:="UpdateAddress=" & file)
            ' The step is posted rather than run, so the check can go on without holding the test
            ' thread.
            run.Agent.Post(Sub(f) Click(Element(Of UpdateElement)(f), "Check"))
            Dim answer As Func(Of Form, Object) = Function(f) Agent.Find(Of Label)(Element(Of UpdateElement)(f))(0).Text
            ' The label stays empty until the answer arrives.
            ProgramRun.WaitFor(Function() CStr(run.Agent.Run(answer)) <> "", "the answer")
            Assert.Equal("5.1.0.0 / " & newest & ": " & said, run.Agent.Run(answer))
        End Using
    End Sub

    <Fact>
    Public Sub WelcomeLinkMakesTheShortcutOnTheDesktop()
        Dim desktop As String = Path.Combine(ProgramRun.NewHome(), "Desktop")
        ' This is the desktop folder the program finds, where the shortcut must appear.
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", desktop)
        Using run As New ProgramRun()
            run.Agent.Post(Sub(f) Agent.Follow(Agent.Find(Of LinkLabel)(Element(Of WelcomeElement)(f))(2)))
            ProgramRun.WaitFor(Function() File.Exists(Path.Combine(desktop, "Security.lnk")), "the shortcut")
        End Using
        ' The variable is cleared before the assert so that later tests see the default again.
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", Nothing)
        ' The shortcut file's text is its target path.
        Assert.EndsWith(Path.DirectorySeparatorChar & "Security.exe", File.ReadAllText(Path.Combine(desktop, "Security.lnk")))
    End Sub

    <Fact>
    Public Sub AboutWelcomeAndHeaderLinesTellProgramLicenceComputerAndUser()
        Using run As New ProgramRun()
            ' The labels in order are the name and version, the trial days left, then three
            ' bracketed ids.
            Assert.Equal({"Security 5.1.0.0", "Trial: 30 days left", "[1090]", "[1092]", "[1096]"}, run.Agent.Run(Function(f) Agent.Find(Of Label)(Element(Of WelcomeElement)(f)).Select(Function(l) l.Text).ToArray()))
            Dim header As String = CStr(run.Agent.Run(Function(f) Agent.Elements(f).SelectMany(Function(e) Agent.Find(Of HeaderElement)(e)).First().Text))
            For Each part As String In {Environment.MachineName, Environment.OSVersion.VersionString, Environment.UserName}
                Assert.Contains(part, header)
            Next
            ' The about box is a dialog, and answering OK leaves no dialog open for Dispose's
            ' Close.
            run.Agent.Click("btAbout")
            Dim about As String = run.Dialog()
            Assert.Contains("Security 5.1.0.0", about)
            Assert.Contains("Trial: 30 days left", about)
            run.Agent.Answer("OK")
        End Using
    End Sub

    Private Shared Function StartAtLogon(f As Form, checked As Boolean) As Object
        ' It opens page 1's first entry and sets its first check box, then reads the Run value;
        ' GetValue gives Nothing when the value is absent.
        Agent.Find(Of CheckBox)(Agent.Open(Of InstallElement)(f, 1, 0))(0).Checked = checked
        Return Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Run", "Security", Nothing)
    End Function

    <Fact>
    Public Sub RunValueIsSetAndCleared()
        Using run As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Run")
            ' Passing False lets a missing value go through, so the test starts without one.
            run.DeleteValue("Security", False)
        End Using
        Using run As New ProgramRun()
            ' The value is the executable's path in quotes.
            Assert.Equal("""" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Security.exe") & """", run.Agent.Run(Function(f) StartAtLogon(f, True)))
            Assert.Null(run.Agent.Run(Function(f) StartAtLogon(f, False)))
        End Using
    End Sub

    Private Shared Function ClearHistory(f As Form) As Object
        ' It fills both the journal and the error log so that Clear has something to empty.
        EventJournal.Write(New JournalEntry("test", JournalLevel.Error, "title", "text"))
        File.WriteAllText(ErrorReporter.LogPath, "error")
        Click(Agent.Open(Of PrivacyElement)(f, 1, 4), "Clear")
        ' This counts what the dashboard lists after Clear.
        Return Agent.Field(Of MainPanel)(f, "dashboardDockResult").GetItemCount()
    End Function

    <Fact>
    Public Sub PrivacyClearEmptiesTheDashboardAndTheErrorLog()
        Using run As New ProgramRun()
            Assert.Equal(0, run.Agent.Run(AddressOf ClearHistory))
            ' ErrorLog gives "" once the file is gone or empty.
            Assert.Equal("", run.ErrorLog())
        End Using
    End Sub

    Private Shared Function Uninstall(f As Form) As Object
        Dim key As String = "Software\Microsoft\Windows\CurrentVersion\Uninstall\security-test"
        Using entry As RegistryKey = Registry.CurrentUser.CreateSubKey(key)
            entry.SetValue("DisplayName", "security-test")
            ' The command touches a file in the run's home, so the file's existence shows that the
            ' command ran.
            entry.SetValue("UninstallString", "touch " & Path.Combine(Environment.GetEnvironmentVariable("HOME"), "uninstalled"))
        End Using
        Dim element As InstallerElement = Agent.Open(Of InstallerElement)(f, 3, 0)
        ' The key is removed before the selection, so the entry and its command must come from the
        ' list read when the element opened.
        Registry.CurrentUser.DeleteSubKey(key)
        Agent.Find(Of ListBox)(element)(0).SelectedItem = "security-test"
        Click(element, "Uninstall")
        Return Nothing
    End Function

    <Fact>
    Public Sub InstalledProgramIsListedAndItsUninstallCommandRun()
        Using run As New ProgramRun()
            run.Agent.Run(AddressOf Uninstall)
            ' There is no wait, so the file must exist as soon as the step returns.
            Assert.True(File.Exists(Path.Combine(run.Home, "uninstalled")))
        End Using
    End Sub

    ''' <summary>Opens the cleaner, points it at the home's folder clean and starts its scan.</summary>
    Private Shared Function Scan(Of T As CleanerElement)(f As Form, page As Integer, entry As Integer) As Object
        Dim cleaner As T = Agent.Open(Of T)(f, page, entry)
        cleaner.Folder = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "clean")
        Click(cleaner, "Scan")
        Return Nothing
    End Function

    Private Shared Function Listed(f As Form) As Object
        ' Each item becomes its text plus "+" when checked or "-" when not, sorted and joined with
        ' spaces, for example "a+ b+ c+".
        Return String.Join(" ", Agent.Find(Of ListView)(Agent.Shown(f))(0).Items.Cast(Of ListViewItem)().Select(Function(i) i.Text & If(i.Checked, "+", "-")).OrderBy(Function(t) t))
    End Function

    Private Shared Function DeleteAllButB(f As Form) As Object
        ' Items are keyed by full path, while their text is the bare name.
        Agent.Find(Of ListView)(Agent.Shown(f))(0).Items(Path.Combine(Environment.GetEnvironmentVariable("HOME"), "clean", "b")).Checked = False
        Click(Agent.Shown(f), "Delete")
        Return Nothing
    End Function

    <Fact>
    Public Sub CleanerDeletesTheCheckedFilesAndTheUncheckedOneStaysUnchecked()
        Using run As New ProgramRun()
            Dim folder As String = Directory.CreateDirectory(Path.Combine(run.Home, "clean")).FullName
            For Each file As String In {"a", "b", "c"}
                IO.File.WriteAllText(Path.Combine(folder, file), file)
            Next
            run.Agent.Run(Function(f) Scan(Of ActionElementIn)(f, 3, 3))
            ' The scan lists every file in the folder and checks each one.
            ProgramRun.WaitFor(Function() CStr(run.Agent.Run(AddressOf Listed)) = "a+ b+ c+", "the scan")
            run.Agent.Run(AddressOf DeleteAllButB)
            ' After the delete and a new scan, only b is left, and it is still unchecked.
            ProgramRun.WaitFor(Function() CStr(run.Agent.Run(AddressOf Listed)) = "b-", "the scan after deleting")
            ' The dashboard then lists one item.
            Assert.Equal(1, run.Agent.Run(Function(f) Agent.Field(Of MainPanel)(f, "dashboardDockResult").GetItemCount()))
            ' A second cleaner on another page scans the same folder and also shows b unchecked.
            run.Agent.Run(Function(f) Scan(Of ActionElementIa)(f, 5, 2))
            ProgramRun.WaitFor(Function() CStr(run.Agent.Run(AddressOf Listed)) = "b-", "the other cleaner's scan")
        End Using
    End Sub
End Class
