Imports System.IO
Imports HDDObserver.Implementation

''' <summary>
''' xUnit makes a new instance for each test, so each test gets its own empty temporary folder as
''' SMART_DISK_FOLDER, and Dispose puts back the value the process had before.
''' </summary>
Public Class DiskMonitorTests
    Implements IDisposable
    ''' <summary>
    ''' This is read before the constructor changes the variable, so Dispose can restore it,
    ''' including Nothing.
    ''' </summary>
    Private ReadOnly saved As String = Environment.GetEnvironmentVariable("SMART_DISK_FOLDER")
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "disks-" & Guid.NewGuid().ToString("N"))).FullName

    Public Sub New()
        Environment.SetEnvironmentVariable("SMART_DISK_FOLDER", folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("SMART_DISK_FOLDER", saved)
        Directory.Delete(folder, True)
    End Sub

    ''' <summary>Writes a disk: attributes 1, 5 (current given, threshold 10) and 194 (raw: the temperature).</summary>
    Private Function MakeDisk(name As String, Optional current As Integer = 100, Optional temperature As Integer = 40, Optional checksumOff As Integer = 0) As String
        ' There are two 512-byte blocks. Each row sits at offset 2 + 12·i, that is 2, 14 and 26,
        ' in both blocks: the first block holds id, current, worst and raw, the second holds id
        ' and threshold.
        Dim sectors(1023) As Byte
        Dim rows As Integer()() = {({1, 100, 51, 0}), ({5, current, 10, 3}), ({194, 60, 0, temperature})}
        For i As Integer = 0 To 2
            Dim o As Integer = 2 + 12 * i
            ' Current is written at both o+3 and o+4, which is why a health row reads "5|9|9|10|3"
            ' with the 9 twice.
            sectors(o) = CByte(rows(i)(0)) : sectors(o + 3) = CByte(rows(i)(1)) : sectors(o + 4) = CByte(rows(i)(1)) : sectors(o + 5) = CByte(rows(i)(3))
            sectors(512 + o) = CByte(rows(i)(0)) : sectors(512 + o + 1) = CByte(rows(i)(2))
        Next
        ' Byte 511 makes the first block sum to a multiple of 256, and Mod binds tighter than
        ' minus, so 512 - (sum Mod 256) stays positive. With the defaults the first 511 bytes sum
        ' to 763, 763 Mod 256 = 251 and 512 - 251 = 261, which Mod 256 gives 5; 763 + 5 = 768 =
        ' 3·256. A nonzero checksumOff makes the sum miss.
        sectors(511) = CByte((512 - sectors.Take(511).Sum(Function(b) CInt(b)) Mod 256 + checksumOff) Mod 256)
        Dim file As String = Path.Combine(folder, name & ".smart")
        IO.File.WriteAllBytes(file, sectors)
        Return file
    End Function

    ''' <summary>
    ''' It first waits for the form's pagesReady flag, then for the number of first-page entries
    ''' titled "[1045]" to equal smartEntries exactly, so an extra entry also times out.
    ''' </summary>
    Private Shared Sub WaitForPages(run As ProgramRun, smartEntries As Integer)
        ProgramRun.WaitFor(Function() CBool(run.Agent.Run(Function(f) Agent.Field(Of Boolean)(f, "pagesReady"))), "the disk pages")
        ProgramRun.WaitFor(Function() CInt(run.Agent.Run(Function(f) Agent.Page(f, 0).Entries.Where(Function(e) e.Title = "[1045]").Count())) = smartEntries, "the SMART entries")
    End Sub

    ''' <summary>Opens each entry of the first page and gives back the titles of those that show.</summary>
    Private Shared Function OpenEach(f As Form) As Object
        Dim titles As New List(Of String)()
        ' ToArray fixes the list before selecting an entry changes what is shown.
        For Each entry As RunnerItem In Agent.Page(f, 0).Entries.ToArray()
            Agent.Page(f, 0).SelectEntry(entry)
            titles.Add(If(Agent.Shown(f) Is entry.Host, entry.Title, "not shown"))
        Next
        Return String.Join(",", titles)
    End Function

    <Fact>
    Public Sub EachPageOpensFromTheFirstPageAndTheWrongChecksumDiskHasNoSmartEntry()
        ' With the variable cleared, ProgramRun falls back to the stubs/disks folder beside the
        ' build, whose disks are expected to give two SMART entries.
        Environment.SetEnvironmentVariable("SMART_DISK_FOLDER", Nothing)
        Using run As New ProgramRun()
            WaitForPages(run, 2)
            Dim opened As String = CStr(run.Agent.Run(AddressOf OpenEach))
            Dim drives As Integer = DriveInfo.GetDrives().Count(Function(d) d.DriveType = DriveType.Fixed AndAlso d.IsReady)
            ' Only the tail is fixed: one "[1036]" for each fixed, ready drive, then the remaining
            ' entries in page order, one of them with an empty title.
            Assert.EndsWith(String.Concat(Enumerable.Repeat(",[1036]", drives)) & ",[1038],,[1041],[1041],[1043],[1045],[1045]", opened)
            ' This leaves time for a refresh before checking that nothing was logged.
            Threading.Thread.Sleep(1500)
            Assert.Equal("", run.ErrorLog())
        End Using
    End Sub

    ''' <summary>The size as the pages show it: in the largest of the units of 1024 that leaves at least 1, to two decimals.</summary>
    Private Shared Function Shown(bytes As Long) As String
        ' For 1,500,000,000 bytes, Log base 1024 is about 3.03, so power is 3, and 1.5e9 / 1024^3
        ' ≈ 1.397 shows as "1.4 GB". Min caps the unit at TB.
        Dim power As Integer = Math.Min(4, CInt(Math.Floor(Math.Log(bytes, 1024))))
        Return (bytes / 1024 ^ power).ToString("0.##") & " " & {"B", "KB", "MB", "GB", "TB"}(power)
    End Function

    <Fact>
    Public Sub SizesAreThoseOfDriveInfo()
        Dim snapshot As DiskSnapshot = New SnapshotProvider().GetSnapshot()
        Dim drives As DriveInfo() = DriveInfo.GetDrives().Where(Function(d) d.DriveType = DriveType.Fixed AndAlso d.IsReady).ToArray()
        ' Drives are compared by name and size in DriveInfo's order, so the snapshot must keep
        ' that order and drop the same drives.
        Assert.Equal(drives.Select(Function(d) d.Name & d.TotalSize), snapshot.Disks().Select(Function(d) d.Name & d.TotalSize))
        Assert.Contains(Shown(drives(0).TotalSize), Agent.Texts(New DiskPage(snapshot, 0)))
        ' The summary shows label lines in this order: the drive count, then the total of all
        ' sizes in the same format.
        Assert.Contains("Drives" & vbLf & drives.Length & vbLf & "Total size" & vbLf & Shown(drives.Sum(Function(d) d.TotalSize)), Agent.Texts(New SummaryPage(snapshot)))
    End Sub

    <Fact>
    Public Sub HealthPageNamesAttributesAtOrBelowTheirThreshold()
        ' Current 11 stays above threshold 10 and current 10 equals it, so only b fails, and the
        ' text gives current <= threshold.
        MakeDisk("a", 11)
        MakeDisk("b", 10)
        Assert.Contains("a: Good" & Environment.NewLine & "b: Failing: 5 (10 <= 10)", Agent.Texts(New HealthPage(New SnapshotProvider().GetSnapshot()).GetElements()(0)))
    End Sub

    <Fact>
    Public Sub DiskWithAShortFileHasNoSmartData()
        ' New Byte(600) holds 601 bytes, fewer than the 1024 that MakeDisk writes, so only the
        ' good disk may yield SMART data.
        File.WriteAllBytes(Path.Combine(folder, "short.smart"), New Byte(600) {})
        MakeDisk("good")
        Assert.Single(New SnapshotProvider().GetSnapshot().SmartData())
    End Sub

    <Fact>
    Public Sub TemperaturesComeFromAttribute194AndStayInTheHistoryAfterARestart()
        ' Both runs share this home, so the history saved when the first run closes is read by the
        ' second.
        Dim home As String = ProgramRun.NewHome()
        MakeDisk("t", temperature:=41)
        Using run As New ProgramRun(home)
            WaitForPages(run, 1)
            run.Close()
        End Using
        ' This overwrites the same file, because the history is looked up by the disk file's path.
        MakeDisk("t", temperature:=43)
        Using run As New ProgramRun(home)
            WaitForPages(run, 1)
            ' The lookup runs inside the program's domain, where GraphSaver holds the history.
            Assert.Equal("41,43", run.Agent.Run(Function(f) String.Join(",", GraphSaver.Values(Path.Combine(Environment.GetEnvironmentVariable("SMART_DISK_FOLDER"), "t.smart")))))
        End Using
    End Sub

    <Fact>
    Public Sub PagesFollowAChangeOfTheFilesAtTheNextRefresh()
        MakeDisk("c")
        MakeDisk("e")
        Using run As New ProgramRun()
            WaitForPages(run, 2)
            MakeDisk("c", 9)
            ' The health page changes only after a refresh rereads the file.
            ProgramRun.WaitFor(Function() CStr(run.Agent.Run(Function(f) Agent.Texts(Agent.Field(Of HealthPage)(f, "healthView").GetElements()(0)))).Contains("c: Failing: 5 (9 <= 10)"), "the health page")
            ' The cells of a row are id, current, worst, threshold and raw.
            Assert.Contains("5|9|9|10|3", CStr(run.Agent.Run(Function(f) String.Join(",", Agent.Page(f, 0).Entries.First(Function(e) e.Title = "[1041]").Host.GetElements()(0).Controls.OfType(Of ListView)().Single().Items.Cast(Of ListViewItem)().Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text)))))))
        End Using
    End Sub

    <Fact>
    Public Sub WithoutSmartDisksThePagesGoOnRefreshing()
        Using run As New ProgramRun()
            ' The folder is empty, so zero SMART entries are expected, and the refreshes after
            ' that must log no error.
            WaitForPages(run, 0)
            Threading.Thread.Sleep(1500)
            Assert.Equal("", run.ErrorLog())
        End Using
    End Sub

    <Fact>
    Public Sub CheckNowReadsTheDiskAgain()
        MakeDisk("d")
        Dim reader As New SmartReader()
        reader.Init()
        ' The element is built directly, outside the program, so its run is watched from this
        ' thread.
        Dim element As New SmartRunnable(reader, 0)
        element.LoadContent()
        Assert.Contains("d: Good", Agent.Texts(element))
        MakeDisk("d", checksumOff:=1)
        Dim stopped As Boolean
        AddHandler element.Stopped, Sub() stopped = True
        element.StartRun()
        ' DoEvents lets this thread's queued messages run on each poll, since no message loop runs
        ' here.
        ProgramRun.WaitFor(Function()
                               Application.DoEvents()
                               Return stopped
                           End Function, "the check")
        ' The first load said Good, so this text can come only from a new read of the file, whose
        ' checksum is now off by one.
        Assert.Contains("d: Checksum error", Agent.Texts(element))
    End Sub
End Class
