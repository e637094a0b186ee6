Namespace My

    Partial Friend Class MyApplication

        ''' <summary>Returning False ends the run before the main form is shown.</summary>
        Protected Overrides Function OnStartup(ByVal eventArgs As ApplicationServices.StartupEventArgs) As Boolean
            ' The base startup runs first; when it declines, AppStateHolder is never initialised
            ' and the run ends.
            If Not MyBase.OnStartup(eventArgs) Then
                Return False
            End If
            ' Command() supplies the switches without the program name, and False marks a desktop
            ' run, so AllowDoEvents is on.
            Return Global.Galtarix.Release.AppStateHolder.Init(Command(), False)
        End Function

        Protected Overrides Function OnUnhandledException(ByVal e As ApplicationServices.UnhandledExceptionEventArgs) As Boolean
            ' The error is logged or shown before the base class decides whether the run goes on.
            Global.Galtarix.Release.AppStateHolder.OnUnhandledException(e.Exception)
            Return MyBase.OnUnhandledException(e)
        End Function

    End Class

End Namespace
