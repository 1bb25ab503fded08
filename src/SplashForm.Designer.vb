Partial Class SplashForm
    Inherits Form

    Protected Overrides Sub Dispose(disposing As Boolean)

        If disposing Then closeTimer.Dispose()
        MyBase.Dispose(disposing)

    End Sub

End Class
