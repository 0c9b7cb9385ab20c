Imports System.IO
Imports HDDObserver.Implementation

''' <summary>A fixed drive as DriveInfo gives it.</summary>
Public Class DriveData
    Public Property Name As String
    Public Property Format As String
    Public Property TotalSize As Long
    Public Property FreeSpace As Long

    ''' <summary>
    ''' Derived on each read rather than stored, so it follows any change to TotalSize or FreeSpace;
    ''' for 500 GB total and 120 GB free it gives 380 GB.
    ''' </summary>
    Public ReadOnly Property UsedSpace As Long
        Get
            Return TotalSize - FreeSpace
        End Get
    End Property
End Class

''' <summary>A disk whose SMART data is correct: its name, attributes and temperature (-1 without attribute 194).</summary>
Public Class SmartDisk
    Public ReadOnly Property Name As String
    Public ReadOnly Property Attributes As SmartAttribute()
    ''' <summary>
    ''' Stays -1 when no attribute has Id 194; DiskSnapshot.Temperatures uses the sign of this value
    ''' to pick the disks to graph.
    ''' </summary>
    Public ReadOnly Property Temperature As Integer = -1

    Public Sub New(name As String, attributes As SmartAttribute())
        Me.Name = name
        Me.Attributes = attributes
        ' When several attributes carry Id 194, the last one wins. Only the lowest byte of the raw
        ' value is kept, so a raw value of &H2D00000032 yields &H32, that is 50.
        For Each attribute As SmartAttribute In attributes.Where(Function(a) a.Id = 194)
            Temperature = CInt(attribute.Raw And &HFF)
        Next
    End Sub

    Public ReadOnly Property Caption As String
        Get
            ' Strips the folder and the extension from the disk name to make the label shown on
            ' pages, while Name stays the key used with GraphSaver.
            Return Path.GetFileNameWithoutExtension(Name)
        End Get
    End Property
End Class

''' <summary>The drives and SMART disks at one moment.</summary>
Public Class DiskSnapshot
    Private ReadOnly drives As DriveData()
    Private ReadOnly smart As SmartDisk()

    Public Sub New(drives As DriveData(), smart As SmartDisk())
        Me.drives = drives
        Me.smart = smart
    End Sub

    Public Function Disks() As DriveData()
        Return drives
    End Function

    Public Function SmartData() As SmartDisk()
        Return smart
    End Function

    ''' <summary>The attributes of each SMART disk.</summary>
    Public Function Attributes() As SmartAttribute()()
        ' The result is index-aligned with SmartData(): entry i holds the attributes of SMART disk
        ' i, which AttributePage relies on.
        Return smart.Select(Function(disk) disk.Attributes).ToArray()
    End Function

    ''' <summary>The SMART disks that report a temperature.</summary>
    Public Function Temperatures() As SmartDisk()
        ' This filtered array has its own indexing, so an index into it, as TemperaturePage uses,
        ' no longer matches an index into SmartData() once some disk lacks a temperature.
        Return smart.Where(Function(disk) disk.Temperature >= 0).ToArray()
    End Function
End Class

''' <summary>Takes snapshots of the fixed drives and of the SMART disks; each temperature goes into GraphSaver.</summary>
Public Class SnapshotProvider
    Private ReadOnly reader As New SmartReader()

    Public Sub New()
        ' Init fills the reader's disk list; until it has run, HddCount is zero and GetSnapshot
        ' finds no SMART disks.
        reader.Init()
    End Sub

    Public Function GetSnapshot() As DiskSnapshot
        ' Only fixed drives that report ready are queried, because DriveFormat and the size
        ' properties throw on a drive that is not ready.
        Dim drives As DriveData() = DriveInfo.GetDrives().Where(Function(d) d.DriveType = DriveType.Fixed AndAlso d.IsReady).Select(
            Function(d) New DriveData() With {.Name = d.Name, .Format = d.DriveFormat, .TotalSize = d.TotalSize, .FreeSpace = d.TotalFreeSpace}).ToArray()
        Dim smart As New List(Of SmartDisk)()
        For index As Integer = 0 To reader.HddCount - 1
            ' Refresh overwrites the reader's IsSmartCorrect and Attributes, so both are read
            ' right after it for the same index; disks whose read failed or whose checksum is
            ' wrong are left out of the snapshot.
            reader.Refresh(index)
            If reader.IsSmartCorrect Then smart.Add(New SmartDisk(reader.DiskName(index), reader.Attributes))
        Next
        Dim snapshot As New DiskSnapshot(drives, smart.ToArray())
        ' Every snapshot offers its temperatures to GraphSaver, so how often GetSnapshot is called
        ' sets how often readings arrive; Add drops unchanged repeats within a minute.
        For Each disk As SmartDisk In snapshot.Temperatures()
            GraphSaver.Add(disk.Name, disk.Temperature)
        Next
        Return snapshot
    End Function
End Class

''' <summary>The temperature history of each disk: a reading when it changes or a minute has passed, 1440 at most; saved in a folder.</summary>
Public NotInheritable Class GraphSaver
    Private Const FileName As String = "temperatures.txt"
    Private Const Limit As Integer = 1440
    ''' <summary>
    ''' Keyed by disk name, each list ordered oldest first. Every public member locks this
    ''' dictionary, since Readings can add entries to it.
    ''' </summary>
    Private Shared ReadOnly history As New Dictionary(Of String, List(Of Reading))()

    Private Class Reading
        Public Time As DateTime
        Public Value As Integer
    End Class

    ''' <summary>
    ''' Replaces the in-memory history with the file's contents; each line holds name, ticks and
    ''' value separated by tabs, the layout Shutdown writes. Without a file the history stays empty.
    ''' </summary>
    Public Shared Sub Init(path As String)
        Dim file As String = IO.Path.Combine(path, FileName)
        SyncLock history
            history.Clear()
            If Not IO.File.Exists(file) Then Return
            For Each fields As String() In IO.File.ReadAllLines(file).Select(Function(line) line.Split(ControlChars.Tab))
                Readings(fields(0)).Add(New Reading() With {.Time = New DateTime(Long.Parse(fields(1))), .Value = Integer.Parse(fields(2))})
            Next
        End SyncLock
    End Sub

    Public Shared Sub Shutdown(path As String)
        SyncLock history
            ' Writes every reading of every disk as one line each, overwriting the file, so Init
            ' at the next start restores the same history.
            IO.File.WriteAllLines(IO.Path.Combine(path, FileName), history.SelectMany(
                Function(pair) pair.Value.Select(Function(r) String.Join(ControlChars.Tab, pair.Key, r.Time.Ticks, r.Value))).ToArray())
        End SyncLock
    End Sub

    ''' <summary>Adds a reading of the disk's temperature.</summary>
    Public Shared Sub Add(disk As String, value As Integer)
        SyncLock history
            Dim list As List(Of Reading) = Readings(disk)
            ' A reading is skipped only when it equals the last value and under 60 seconds have
            ' passed: 41 after 41 at 30 s is dropped, while 41 at 75 s or 42 at 5 s is kept.
            If list.Count > 0 AndAlso list(list.Count - 1).Value = value AndAlso (DateTime.Now - list(list.Count - 1).Time).TotalSeconds < 60 Then Return
            list.Add(New Reading() With {.Time = DateTime.Now, .Value = value})
            ' Removes the oldest entry once the count passes 1440, keeping the list at that size;
            ' at one reading a minute 1440 entries cover 24 hours.
            If list.Count > Limit Then list.RemoveAt(0)
        End SyncLock
    End Sub

    ''' <summary>The disk's readings, oldest first.</summary>
    Public Shared Function Values(disk As String) As Integer()
        SyncLock history
            Return Readings(disk).Select(Function(r) r.Value).ToArray()
        End SyncLock
    End Function

    ''' <summary>
    ''' Creates an empty list for an unknown disk, so Values for a disk never seen returns an empty
    ''' array. Callers must already hold the history lock.
    ''' </summary>
    Private Shared Function Readings(disk As String) As List(Of Reading)
        If Not history.ContainsKey(disk) Then history(disk) = New List(Of Reading)()
        Return history(disk)
    End Function
End Class

Namespace HDDObserver.Implementation
    ''' <summary>One SMART attribute of a disk.</summary>
    Public Class SmartAttribute
        Public Property Id As Integer
        Public Property Current As Integer
        Public Property Worst As Integer
        Public Property Threshold As Integer
        Public Property Raw As Long

        ''' <summary>
        ''' With Threshold 0, as given when the thresholds sector has no entry for this id, only a
        ''' Current of 0 counts as failing.
        ''' </summary>
        Public ReadOnly Property Failing As Boolean
            Get
                Return Current <= Threshold
            End Get
        End Property
    End Class

    ''' <summary>Reads each disk's SMART data and thresholds sectors (ATA layout) from the device.</summary>
    Public Class SmartReader
        Private disks As String() = {}

        Public ReadOnly Property IsSmartCorrect As Boolean
        Public ReadOnly Property Attributes As SmartAttribute() = {}

        Public Sub Init()
            disks = SmartDevice.SmartDisks.List()
        End Sub

        Public ReadOnly Property HddCount As Integer
            Get
                Return disks.Length
            End Get
        End Property

        Public Function DiskName(index As Integer) As String
            Return disks(index)
        End Function

        ''' <summary>Reads the disk again; IsSmartCorrect says whether its data was read with a right checksum.</summary>
        Public Sub Refresh(index As Integer)
            ' Resetting first means every early return leaves IsSmartCorrect False and Attributes
            ' empty rather than the previous disk's data.
            _IsSmartCorrect = False
            _Attributes = {}
            Dim data, limits As Byte()
            Try
                data = SmartDevice.SmartDisks.ReadSector(disks(index), 0)
                limits = SmartDevice.SmartDisks.ReadSector(disks(index), 1)
            Catch ex As IOException
                Return
            End Try
            ' The data sector is accepted only when all its bytes sum to a multiple of 256.
            If data.Sum(Function(b) CInt(b)) Mod 256 <> 0 Then Return
            Dim thresholds As New Dictionary(Of Integer, Integer)()
            ' 30 entries of 12 bytes starting at offset 2 (offsets 2, 14, ..., 350); in the
            ' thresholds sector byte 0 of an entry is the attribute id and byte 1 its threshold.
            For offset As Integer = 2 To 2 + 29 * 12 Step 12
                thresholds(limits(offset)) = limits(offset + 1)
            Next
            Dim list As New List(Of SmartAttribute)()
            For offset As Integer = 2 To 2 + 29 * 12 Step 12
                ' An id of 0 marks an unused entry.
                If data(offset) = 0 Then Continue For
                Dim raw As Long = 0
                ' Bytes 5 to 10 of the entry form a six-byte little-endian raw value, built from
                ' the highest byte down; byte 5 = 1 and byte 6 = 2 with the rest 0 give 2 * 256 +
                ' 1 = 513.
                For b As Integer = 10 To 5 Step -1
                    raw = (raw << 8) Or data(offset + b)
                Next
                ' Bytes 3 and 4 are the current and worst values; an id with no entry in the
                ' thresholds sector gets threshold 0.
                list.Add(New SmartAttribute() With {.Id = data(offset), .Current = data(offset + 3), .Worst = data(offset + 4),
                                                     .Threshold = If(thresholds.ContainsKey(data(offset)), thresholds(data(offset)), 0), .Raw = raw})
            Next
            _Attributes = list.ToArray()
            _IsSmartCorrect = True
        End Sub
    End Class
End Namespace
