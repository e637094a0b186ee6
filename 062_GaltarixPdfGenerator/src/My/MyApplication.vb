' Hooks the Visual Basic application framework into AppStateHolder: startup runs the base checks
' and then AppStateHolder.Init with the process command line, and unhandled exceptions are logged
' there before the base handler decides the outcome.
Namespace My

    Partial Friend Class MyApplication

        Protected Shadows Property IsSingleInstance() As Boolean
            Get
                Return MyBase.IsSingleInstance
            End Get
            Set(ByVal value As Boolean)
                ' The assigned value is ignored; single-instance mode is on exactly when not
                ' running as a service.
                MyBase.IsSingleInstance = Not Global.Galtarix.UnattendedModules.ApplicationState.Instance.Service
            End Set
        End Property

        Protected Overrides Function OnStartup(ByVal eventArgs As ApplicationServices.StartupEventArgs) As Boolean
            If Not MyBase.OnStartup(eventArgs) Then
                Return False
            Else
                Return Global.Galtarix.PdfGenerator.AppStateHolder.Init(Command(), False)
            End If
        End Function

        Protected Overrides Function OnUnhandledException(ByVal e As ApplicationServices.UnhandledExceptionEventArgs) As Boolean
            Global.Galtarix.PdfGenerator.AppStateHolder.OnUnhandledException(e.Exception)
            Return MyBase.OnUnhandledException(e)
        End Function

    End Class

End Namespace
