' Stand-in for reading a physical drive's SMART sectors (on Windows, an ioctl on \\.\PhysicalDriveN): each disk is a
' 1024-byte file *.smart (SMART data sector, then thresholds sector) in the folder named by SMART_DISK_FOLDER.
Imports System.IO

Namespace SmartDevice
    Public NotInheritable Class SmartDisks
        ''' <summary>The disks found: the paths of the folder's *.smart files, in name order.</summary>
        Public Shared Function List() As String()
            Dim folder As String = Environment.GetEnvironmentVariable("SMART_DISK_FOLDER")
            If String.IsNullOrEmpty(folder) OrElse Not Directory.Exists(folder) Then Return New String() {}
            Return Directory.GetFiles(folder, "*.smart").OrderBy(Function(file) file).ToArray()
        End Function

        ''' <summary>The disk's 512-byte sector: 0 is the SMART data, 1 the thresholds.</summary>
        Public Shared Function ReadSector(disk As String, sector As Integer) As Byte()
            Dim buffer(511) As Byte
            Using stream As FileStream = File.OpenRead(disk)
                stream.Position = sector * 512
                If stream.Read(buffer, 0, 512) <> 512 Then Throw New IOException("Short sector: " & disk)
            End Using
            Return buffer
        End Function
    End Class
End Namespace
