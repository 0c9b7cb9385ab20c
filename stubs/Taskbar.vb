' Stand-in for the Windows taskbar's progress on a window's button (ITaskbarList3), which this machine lacks:
' it keeps the state that each window last asked for.
Namespace Taskbar
    Public NotInheritable Class TaskbarList
        Private Shared ReadOnly states As New Dictionary(Of IntPtr, Integer)()

        Public Shared Sub SetProgressState(window As IntPtr, state As Integer)
            SyncLock states
                states(window) = state
            End SyncLock
        End Sub

        Public Shared Function GetProgressState(window As IntPtr) As Integer
            SyncLock states
                Return If(states.ContainsKey(window), states(window), 0)
            End SyncLock
        End Function
    End Class
End Namespace
