Namespace App.Core
    ''' <summary>
    ''' The add-in's start-up work, run when the ribbons are made.
    ''' </summary>
    Friend NotInheritable Class Bootstrap

        Private Shared _isPrepared As Boolean

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Runs the start-up check that nothing else starts, ConverterLauncher.RefreshStatus, once.
        ''' First use of ConverterLauncher validates its licence; a refusal is not caught here, so it
        ''' reaches the caller and Prepare runs again on the next call.
        ''' </summary>
        Friend Shared Sub Prepare()
            If _isPrepared Then Exit Sub
            App.Launcher.ConverterLauncher.RefreshStatus()
            _isPrepared = True
        End Sub
    End Class
End Namespace
