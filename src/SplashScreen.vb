''' <summary>
''' A sealed class that declares no members, so nothing can inherit from it.
''' </summary>
Public NotInheritable Class SplashScreen

End Class
