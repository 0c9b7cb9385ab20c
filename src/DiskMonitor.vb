' PLACEHOLDER for issue 6: replaced by the disk monitor.
Public Class DiskSnapshot
    Public Function Disks() As Object()
        Return New Object() {}
    End Function
    Public Function Attributes() As Object()
        Return New Object() {}
    End Function
    Public Function Temperatures() As Object()
        Return New Object() {}
    End Function
End Class
Public Class SnapshotProvider
    Public Function GetSnapshot() As DiskSnapshot
        Return New DiskSnapshot()
    End Function
End Class
Public Class DiskPage
    Inherits RunnableBase
    Public Sub New(snapshot As DiskSnapshot, index As Integer)
    End Sub
    Public Sub UpdateInfo(snapshot As DiskSnapshot)
    End Sub
End Class
Public Class SummaryPage
    Inherits RunnableBase
    Public Sub New(snapshot As DiskSnapshot)
    End Sub
    Public Sub UpdateInfo(snapshot As DiskSnapshot)
    End Sub
End Class
Public Class TemperaturePage
    Inherits RunnableBase
    Public Sub New(snapshot As DiskSnapshot, index As Integer)
    End Sub
End Class
Public Class AttributePage
    Inherits RunnableBase
    Public Sub New(snapshot As DiskSnapshot, index As Integer)
    End Sub
    Public Sub UpdateInfo(attributes As Object())
    End Sub
End Class
Public Class HealthPage
    Inherits ElementHost
    Public Sub New(snapshot As DiskSnapshot)
        MyBase.New(New RunnableBase() {})
    End Sub
    Public Sub UpdateInfo(snapshot As DiskSnapshot)
    End Sub
End Class
Public NotInheritable Class GraphSaver
    Public Shared Sub Init(path As String)
    End Sub
    Public Shared Sub Shutdown(path As String)
    End Sub
End Class
Namespace HDDObserver.Implementation
    Public Class SmartReader
        Public Sub Init()
        End Sub
        Public ReadOnly Property HddCount As Integer
        Public Sub Refresh(index As Integer)
        End Sub
        Public ReadOnly Property IsSmartCorrect As Boolean
    End Class
End Namespace
Public Class SmartRunnable
    Inherits RunnableElement
    Public Sub New(reader As HDDObserver.Implementation.SmartReader, index As Integer)
    End Sub
    Protected Overrides Function DoWork() As Object
        Return Nothing
    End Function
    Protected Overrides Sub ShowResult(result As Object)
    End Sub
End Class
