' PLACEHOLDER for issue 4: replaced by the settings controls.
Public Class Tweak
End Class
Public Class Selecter
End Class
Public Class SelectTweak
End Class
Public Class Launcher
End Class
Public Class LauncherE5
    Inherits Launcher
End Class
Public Class SelectTweakGa
    Inherits SelectTweak
End Class
Public Class SelectTweakGb
    Inherits SelectTweak
End Class
Public Class SelectTweakGc
    Inherits SelectTweak
End Class
Public Class SelecterE3
    Inherits Selecter
End Class
Public Class SelecterEr
    Inherits Selecter
End Class
Public Class SelecterEx
    Inherits Selecter
End Class
Public Class SelecterEy
    Inherits Selecter
End Class
Public Class SelecterGe
    Inherits Selecter
End Class
Public Class SelecterGf
    Inherits Selecter
End Class
Public Class SelecterGg
    Inherits Selecter
End Class
Public Class TweakD0
    Inherits Tweak
End Class
Public Class TweakD1
    Inherits Tweak
End Class
Public Class TweakD2
    Inherits Tweak
End Class
Public Class TweakD3
    Inherits Tweak
End Class
Public Class TweakD4
    Inherits Tweak
End Class
Public Class TweakD5
    Inherits Tweak
End Class
Public Class TweakD6
    Inherits Tweak
End Class
Public Class TweakD7
    Inherits Tweak
End Class
Public Class TweakD8
    Inherits Tweak
End Class
Public Class TweakD9
    Inherits Tweak
End Class
Public Class TweakDa
    Inherits Tweak
End Class
Public Class TweakDb
    Inherits Tweak
End Class
Public Class TweakDc
    Inherits Tweak
End Class
Public Class TweakDd
    Inherits Tweak
End Class
Public Class TweakDe
    Inherits Tweak
End Class
Public Class TweakDj
    Inherits Tweak
End Class
Public Class TweakDk
    Inherits Tweak
End Class
Public Class TweakDl
    Inherits Tweak
End Class
Public Class TweakDm
    Inherits Tweak
End Class
Public Class TweakDn
    Inherits Tweak
End Class
Public Class TweakDo
    Inherits Tweak
End Class
Public Class TweakDp
    Inherits Tweak
End Class
Public Class TweakDq
    Inherits Tweak
End Class
Public Class TweakDr
    Inherits Tweak
End Class
Public Class TweakDt
    Inherits Tweak
End Class
Public Class TweakE0
    Inherits Tweak
End Class
Public Class TweakE1
    Inherits Tweak
End Class
Public Class TweakE2
    Inherits Tweak
End Class
Public Class TweakE4
    Inherits Tweak
End Class
Public Class TweakE6
    Inherits Tweak
End Class
Public Class TweakE7
    Inherits Tweak
End Class
Public Class TweakE8
    Inherits Tweak
End Class
Public Class TweakE9
    Inherits Tweak
End Class
Public Class TweakEa
    Inherits Tweak
End Class
Public Class TweakEb
    Inherits Tweak
End Class
Public Class TweakEc
    Inherits Tweak
End Class
Public Class TweakEd
    Inherits Tweak
End Class
Public Class TweakEe
    Inherits Tweak
End Class
Public Class TweakEf
    Inherits Tweak
End Class
Public Class TweakEg
    Inherits Tweak
End Class
Public Class TweakEi
    Inherits Tweak
End Class
Public Class TweakEj
    Inherits Tweak
End Class
Public Class TweakEk
    Inherits Tweak
End Class
Public Class TweakEl
    Inherits Tweak
End Class
Public Class TweakEm
    Inherits Tweak
End Class
Public Class TweakEn
    Inherits Tweak
End Class
Public Class TweakEo
    Inherits Tweak
End Class
Public Class TweakEp
    Inherits Tweak
End Class
Public Class TweakEq
    Inherits Tweak
End Class
Public Class TweakEs
    Inherits Tweak
End Class
Public Class TweakEt
    Inherits Tweak
End Class
Public Class TweakEu
    Inherits Tweak
End Class
Public Class TweakEv
    Inherits Tweak
End Class
Public Class TweakEw
    Inherits Tweak
End Class
Public Class TweakEz
    Inherits Tweak
End Class
Public Class TweakF0
    Inherits Tweak
End Class
Public Class TweakF1
    Inherits Tweak
End Class
Public Class TweakF7
    Inherits Tweak
End Class
Public Class TweakF8
    Inherits Tweak
End Class
Public Class TweakF9
    Inherits Tweak
End Class
Public Class TweakFb
    Inherits Tweak
End Class
Public Class TweakFc
    Inherits Tweak
End Class
Public Class TweakFd
    Inherits Tweak
End Class
Public Class TweakFe
    Inherits Tweak
End Class
Public Class TweakFf
    Inherits Tweak
End Class
Public Class TweakFg
    Inherits Tweak
End Class
Public Class TweakFh
    Inherits Tweak
End Class
Public Class TweakFi
    Inherits Tweak
End Class
Public Class TweakFj
    Inherits Tweak
End Class
Public Class TweakFk
    Inherits Tweak
End Class
Public Class TweakFl
    Inherits Tweak
End Class
Public Class TweakFm
    Inherits Tweak
End Class
Public Class TweakFn
    Inherits Tweak
End Class
Public Class TweakFo
    Inherits Tweak
End Class
Public Class TweakFp
    Inherits Tweak
End Class
Public Class TweakFq
    Inherits Tweak
End Class
Public Class TweakFr
    Inherits Tweak
End Class
Public Class TweakFs
    Inherits Tweak
End Class
Public Class TweakFt
    Inherits Tweak
End Class
Public Class TweakFu
    Inherits Tweak
End Class
Public Class TweakFv
    Inherits Tweak
End Class
Public Class TweakFw
    Inherits Tweak
End Class
Public Class TweakFx
    Inherits Tweak
End Class
Public Class TweakFy
    Inherits Tweak
End Class
Public Class TweakFz
    Inherits Tweak
End Class
Public Class TweakGd
    Inherits Tweak
End Class
Public Class TweakGh
    Inherits Tweak
End Class
Public Class TweakGi
    Inherits Tweak
End Class
Public Class TweakGj
    Inherits Tweak
End Class
Public Class TweakGk
    Inherits Tweak
End Class
Public Class TweakGl
    Inherits Tweak
End Class
Public Class TweakGm
    Inherits Tweak
End Class
Public Module ControlFactory
    Public Function a(setting As Object, Optional width As Integer = 0) As Control
        Return New Label()
    End Function
End Module
Public Module SupportLinks
    Public Function a() As Object
        Return Nothing
    End Function
    Public Function b() As Object
        Return Nothing
    End Function
    Public Function c() As Object
        Return Nothing
    End Function
    Public Function d() As Object
        Return Nothing
    End Function
    Public Function e() As Object
        Return Nothing
    End Function
End Module
Public NotInheritable Class ChangeTracker
    Public Shared Function HasChanges() As Boolean
        Return False
    End Function
    Public Shared Sub RevertChanges()
    End Sub
    Public Shared Sub ClearChanges()
    End Sub
End Class
