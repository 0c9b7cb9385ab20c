' PLACEHOLDER for issue 5: replaced by the elements.
Public Class WelcomeElement
    Inherits RunnableBase
End Class
Public Class InstallElement
    Inherits RunnableBase
End Class
Public Class LanguageElement
    Inherits RunnableBase
End Class
Public Class ThemeElement
    Inherits RunnableBase
End Class
Public Class PrivacyElement
    Inherits RunnableBase
End Class
Public Class InstallerElement
    Inherits RunnableBase
End Class
Public Class UpdateElement
    Inherits RunnableElement
    Protected Overrides Function DoWork() As Object
        Return Nothing
    End Function
    Protected Overrides Sub ShowResult(result As Object)
    End Sub
End Class
Public Class ShortcutElement
    Inherits RunnableElement
    Protected Overrides Function DoWork() As Object
        Return Nothing
    End Function
    Protected Overrides Sub ShowResult(result As Object)
    End Sub
End Class
Public Class ShortcutElementI0
    Inherits RunnableElement
    Protected Overrides Function DoWork() As Object
        Return Nothing
    End Function
    Protected Overrides Sub ShowResult(result As Object)
    End Sub
End Class
Public Class ActionElementIn
    Inherits RunnableElement
    Protected Overrides Function DoWork() As Object
        Return Nothing
    End Function
    Protected Overrides Sub ShowResult(result As Object)
    End Sub
End Class
Public Class ActionElementIe
    Inherits RunnableElement
    Protected Overrides Function DoWork() As Object
        Return Nothing
    End Function
    Protected Overrides Sub ShowResult(result As Object)
    End Sub
End Class
Public Class ActionElementIa
    Inherits RunnableElement
    Protected Overrides Function DoWork() As Object
        Return Nothing
    End Function
    Protected Overrides Sub ShowResult(result As Object)
    End Sub
End Class
Public Class HeaderElement
    Inherits Label
End Class
Namespace Localizator
    Public NotInheritable Class SG
        Public Shared Sub Load(language As String)
        End Sub
        Public Shared Function Tr(text As String, id As Integer) As String
            Return If(text <> "", text, "[" & id & "]")
        End Function
    End Class
End Namespace
Namespace Scaners.Base
    Public Class UnselectedItems
        Public Shared Function a(path As String) As UnselectedItems
            Return New UnselectedItems()
        End Function
        Public Sub a()
        End Sub
    End Class
End Namespace
