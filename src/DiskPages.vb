Imports HDDObserver.Implementation

''' <summary>Texts and the attribute table shared by the disk pages.</summary>
Friend Module DiskText
    ''' <summary>
    ''' Divides by 1024 until the value is under 1024 or the unit is TB, then prints at most two
    ''' decimals in the current culture; 1536 gives "1.5 KB", 5368709120 gives "5 GB", and 1024 TB
    ''' or more stays in TB.
    ''' </summary>
    Public Function FormatSize(bytes As Long) As String
        Dim units As String() = {"B", "KB", "MB", "GB", "TB"}
        Dim value As Double = bytes
        Dim unit As Integer = 0
        While value >= 1024 AndAlso unit < units.Length - 1
            value /= 1024
            unit += 1
        End While
        Return String.Format("{0:0.##} {1}", value, units(unit))
    End Function

    ''' <summary>"Good" while every attribute is above its threshold, else the attributes at or below it.</summary>
    Public Function Verdict(attributes As SmartAttribute()) As String
        ' An empty array yields "Good". Otherwise each failing attribute is listed as id (current
        ' <= threshold), for example "Failing: 5 (10 <= 36)".
        Dim failing As SmartAttribute() = attributes.Where(Function(a) a.Failing).ToArray()
        If failing.Length = 0 Then Return "Good"
        Return "Failing: " & String.Join(", ", failing.Select(Function(a) String.Format("{0} ({1} <= {2})", a.Id, a.Current, a.Threshold)))
    End Function

    Public Function NewAttributeList() As ListView
        ' Both attribute pages build their table here, so the five columns always match the row
        ' layout that ShowAttributes fills in.
        Dim list As New ListView() With {.View = View.Details, .FullRowSelect = True, .Size = New Size(470, 330)}
        For Each caption As String In {"ID", "Current", "Worst", "Threshold", "Raw"}
            list.Columns.Add(caption, 90)
        Next
        Return list
    End Function

    Public Sub ShowAttributes(list As ListView, attributes As SmartAttribute())
        Dim rows As String()() = attributes.Select(Function(a) New String() {a.Id.ToString(), a.Current.ToString(), a.Worst.ToString(), a.Threshold.ToString(), a.Raw.ToString()}).ToArray()
        ' The rows are flattened into one string kept in Tag; when new data gives the same string
        ' the list is left untouched, so repeated updates with unchanged values neither rebuild it
        ' nor lose the selection.
        Dim key As String = String.Join("|", rows.Select(Function(r) String.Join(",", r)))
        If key.Equals(list.Tag) Then Return
        list.Tag = key
        list.BeginUpdate()
        list.Items.Clear()
        For index As Integer = 0 To rows.Length - 1
            ' rows and attributes share indexes, so row i takes its colour from attribute i: red
            ' when failing, otherwise the list's own colour.
            list.Items.Add(New ListViewItem(rows(index)) With {.ForeColor = If(attributes(index).Failing, Color.Red, list.ForeColor)})
        Next
        list.EndUpdate()
    End Sub
End Module

''' <summary>A page of captioned values.</summary>
Public MustInherit Class InfoPage
    Inherits RunnableBase
    ''' <summary>
    ''' Two columns, so the caption and value labels added by AddRow fill one row together and the
    ''' next control starts a new row.
    ''' </summary>
    Private ReadOnly table As New TableLayoutPanel() With {.ColumnCount = 2, .AutoSize = True}

    Protected Sub New()
        ' Runs after this class's field initializers and before a subclass's, so the table is in
        ' place when a subclass's field initializers call AddRow; rows then appear in field
        ' declaration order.
        Controls.Add(table)
    End Sub

    ''' <summary>
    ''' Returns the value label so the caller can keep it and set its text on each update.
    ''' </summary>
    Protected Function AddRow(caption As String) As Label
        Dim value As New Label() With {.AutoSize = True}
        table.Controls.Add(New Label() With {.Text = caption, .AutoSize = True})
        table.Controls.Add(value)
        Return value
    End Function

    Protected Sub AddWide(control As Control)
        table.Controls.Add(control)
        ' Spanning both columns gives the control a whole row of its own.
        table.SetColumnSpan(control, 2)
    End Sub
End Class

''' <summary>One drive's name, format, size, free and used space, with a bar.</summary>
Public Class DiskPage
    Inherits InfoPage
    Private ReadOnly index As Integer
    Private ReadOnly nameValue As Label = AddRow("Name")
    Private ReadOnly formatValue As Label = AddRow("Format")
    Private ReadOnly totalValue As Label = AddRow("Total size")
    Private ReadOnly freeValue As Label = AddRow("Free space")
    Private ReadOnly usedValue As Label = AddRow("Used space")
    Private ReadOnly bar As New ProgressBar() With {.Width = 300}

    Public Sub New(snapshot As DiskSnapshot, index As Integer)
        Me.index = index
        ' Added in the constructor body, after the field initializers made the five rows, so the
        ' bar sits below them.
        AddWide(bar)
        UpdateInfo(snapshot)
    End Sub

    Public Sub UpdateInfo(snapshot As DiskSnapshot)
        ' An index past the current drive count leaves the page showing its previous values.
        If index >= snapshot.Disks().Length Then Return
        Dim drive As DriveData = snapshot.Disks()(index)
        nameValue.Text = drive.Name
        formatValue.Text = drive.Format
        totalValue.Text = FormatSize(drive.TotalSize)
        freeValue.Text = FormatSize(drive.FreeSpace)
        usedValue.Text = FormatSize(drive.UsedSpace)
        ' Integer percentage of used space, matching the bar's default 0 to 100 range; 250 GB used
        ' of 1000 GB gives 25, and a zero total gives 0 instead of dividing by zero.
        bar.Value = If(drive.TotalSize > 0, CInt(drive.UsedSpace * 100 \ drive.TotalSize), 0)
    End Sub
End Class

''' <summary>The number of drives and their total, used and free space.</summary>
Public Class SummaryPage
    Inherits InfoPage
    Private ReadOnly countValue As Label = AddRow("Drives")
    Private ReadOnly totalValue As Label = AddRow("Total size")
    Private ReadOnly usedValue As Label = AddRow("Used space")
    Private ReadOnly freeValue As Label = AddRow("Free space")

    Public Sub New(snapshot As DiskSnapshot)
        UpdateInfo(snapshot)
    End Sub

    Public Sub UpdateInfo(snapshot As DiskSnapshot)
        Dim drives As DriveData() = snapshot.Disks()
        countValue.Text = drives.Length.ToString()
        ' Sums run over the snapshot's drives; with none, every line shows "0 B".
        totalValue.Text = FormatSize(drives.Sum(Function(d) d.TotalSize))
        usedValue.Text = FormatSize(drives.Sum(Function(d) d.UsedSpace))
        freeValue.Text = FormatSize(drives.Sum(Function(d) d.FreeSpace))
    End Sub
End Class

''' <summary>A disk's temperature and its history as a line graph.</summary>
Public Class TemperaturePage
    Inherits RunnableBase
    Private ReadOnly disk As SmartDisk
    Private ReadOnly caption As New Label() With {.AutoSize = True}
    Private ReadOnly graph As New PictureBox() With {.Top = 25, .Size = New Size(420, 160), .BorderStyle = BorderStyle.FixedSingle, .BackColor = Color.White}
    Private values As Integer()

    Public Sub New(snapshot As DiskSnapshot, index As Integer)
        ' Keeps the SmartDisk picked from the temperature-reporting disks at construction; its
        ' Name keys the GraphSaver history and its Temperature is only a fallback.
        disk = snapshot.Temperatures()(index)
        Controls.Add(caption)
        Controls.Add(graph)
        AddHandler graph.Paint, AddressOf DrawGraph
        UpdateView()
    End Sub

    ''' <summary>Shows the latest history from GraphSaver.</summary>
    Public Overrides Sub UpdateView()
        values = GraphSaver.Values(disk.Name)
        ' Shows the newest stored reading, or the construction-time temperature while the history
        ' is empty.
        caption.Text = String.Format("{0}: {1} °C", disk.Caption, If(values.Length > 0, values.Last(), disk.Temperature))
        graph.Invalidate()
    End Sub

    Private Sub DrawGraph(sender As Object, e As PaintEventArgs)
        If values.Length = 0 Then Return
        ' A single reading is doubled so DrawLines gets the two points it needs and draws a flat
        ' line.
        Dim points As Integer() = If(values.Length = 1, {values(0), values(0)}, values)
        ' Widening the range by 1 on each side keeps high - low at least 2, so the scale never
        ' divides by zero.
        Dim low As Integer = points.Min() - 1, high As Integer = points.Max() + 1
        Dim width As Integer = graph.ClientSize.Width - 1, height As Integer = graph.ClientSize.Height - 1
        ' x spreads the points evenly across the width and y measures up from the bottom edge;
        ' with values 40, 42, 41 (low 39, high 43) and height 159, the value 40 lands at 159 - 1 *
        ' 159 / 4 = 119.25.
        e.Graphics.DrawLines(Pens.Red, points.Select(Function(v, i) New PointF(i * width / (points.Length - 1), height - (v - low) * height / (high - low))).ToArray())
        e.Graphics.DrawString(high & " °C", Font, Brushes.Gray, 2, 2)
        e.Graphics.DrawString(low & " °C", Font, Brushes.Gray, 2, height - Font.Height)
    End Sub
End Class

''' <summary>The table of one SMART disk's attributes.</summary>
Public Class AttributePage
    Inherits RunnableBase
    Private ReadOnly index As Integer
    Private ReadOnly list As ListView = NewAttributeList()

    Public Sub New(snapshot As DiskSnapshot, index As Integer)
        Me.index = index
        Controls.Add(list)
        ' index selects from all SMART disks in snapshot order, not from the temperature-reporting
        ' subset.
        UpdateInfo(snapshot.Attributes())
    End Sub

    ''' <summary>Shows this page's disk out of every SMART disk's attributes.</summary>
    Public Sub UpdateInfo(attributes As SmartAttribute()())
        ' An out-of-range index leaves the table unchanged.
        If index < attributes.Length Then ShowAttributes(list, attributes(index))
    End Sub
End Class

''' <summary>Each SMART disk's health.</summary>
Public Class HealthPage
    Inherits ElementHost
    Private ReadOnly report As New Label() With {.AutoSize = True}

    Public Sub New(snapshot As DiskSnapshot)
        ' The host gets one plain RunnableBase, which then receives the report label.
        MyBase.New(New RunnableBase() {New RunnableBase()})
        GetElements()(0).Controls.Add(report)
        UpdateInfo(snapshot)
    End Sub

    Public Sub UpdateInfo(snapshot As DiskSnapshot)
        Dim disks As SmartDisk() = snapshot.SmartData()
        Dim text As String = If(disks.Length = 0, "No SMART data", String.Join(Environment.NewLine, disks.Select(Function(d) d.Caption & ": " & Verdict(d.Attributes))))
        ' Assigning only on change leaves the label alone when the text is the same.
        If report.Text <> text Then report.Text = text
        ' Color.Empty lets the label fall back to its inherited colour when no disk has a failing
        ' attribute.
        report.ForeColor = If(disks.Any(Function(d) d.Attributes.Any(Function(a) a.Failing)), Color.Red, Color.Empty)
    End Sub
End Class

''' <summary>One disk's SMART attributes and verdict; "Check now" reads the disk again on a worker thread.</summary>
Public Class SmartRunnable
    Inherits RunnableElement
    Private ReadOnly reader As SmartReader
    Private ReadOnly index As Integer
    Private ReadOnly verdictLabel As New Label() With {.AutoSize = True, .Top = 35}
    Private ReadOnly list As ListView = NewAttributeList()
    Private loaded As Boolean

    Public Sub New(reader As SmartReader, index As Integer)
        Me.reader = reader
        Me.index = index
        Dim check As New Button() With {.Text = "Check now", .AutoSize = True}
        AddHandler check.Click, Sub() StartRun()
        list.Top = 60
        Controls.AddRange(New Control() {check, verdictLabel, list})
    End Sub

    Public Overrides Function RequiresLoading() As Boolean
        Return Not loaded
    End Function

    Public Overrides Sub LoadContent()
        ' Runs the read and the display directly on the calling thread rather than through
        ' StartRun.
        ShowResult(DoWork())
    End Sub

    Protected Overrides Function DoWork() As Object
        ' The lock stops another Refresh on the shared reader from changing IsSmartCorrect and
        ' Attributes between this refresh and the read; the tuple captures both values together.
        SyncLock reader
            reader.Refresh(index)
            Return Tuple.Create(reader.IsSmartCorrect, reader.Attributes)
        End SyncLock
    End Function

    Protected Overrides Sub ShowResult(result As Object)
        Dim data As Tuple(Of Boolean, SmartAttribute()) = DirectCast(result, Tuple(Of Boolean, SmartAttribute()))
        ' Marks the page loaded once any result is shown, so RequiresLoading turns false even
        ' after a checksum error.
        loaded = True
        ' On a checksum error Refresh has left Attributes empty, so the table below shows no rows.
        verdictLabel.Text = IO.Path.GetFileNameWithoutExtension(reader.DiskName(index)) & ": " & If(data.Item1, Verdict(data.Item2), "Checksum error")
        verdictLabel.ForeColor = If(data.Item1 AndAlso Not data.Item2.Any(Function(a) a.Failing), Color.Empty, Color.Red)
        ShowAttributes(list, data.Item2)
    End Sub
End Class
