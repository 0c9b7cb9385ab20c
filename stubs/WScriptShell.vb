' Stand-in for the Windows Script Host's COM object WScript.Shell, which can't be had here: its shortcuts are plain files naming their target.
Imports System.IO

Namespace WScript
    Public Class Shell
        Public Function SpecialFolders(name As String) As String
            Return Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
        End Function

        Public Function CreateShortcut(path As String) As Shortcut
            Return New Shortcut() With {.FullName = path}
        End Function
    End Class

    Public Class Shortcut
        Public Property FullName As String
        Public Property TargetPath As String

        Public Sub Save()
            Directory.CreateDirectory(Path.GetDirectoryName(FullName))
            File.WriteAllText(FullName, TargetPath)
        End Sub
    End Class
End Namespace
