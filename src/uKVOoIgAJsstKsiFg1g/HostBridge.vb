Namespace uKVOoIgAJsstKsiFg1g
    ''' <summary>
    ''' Tells the licence engine whether the process hosting the add-in can still run its check.
    ''' </summary>
    Friend NotInheritable Class HostBridge

        Private Shared _isChecked As Boolean
        Private Shared _isUsable As Boolean

        Private Sub New()
        End Sub

        ''' <summary>
        ''' True while the host is neither shutting down nor unloading the add-in's domain. The
        ''' answer is kept until Reset.
        ''' </summary>
        Friend Shared Function CheckState() As Boolean
            If Not _isChecked Then
                _isUsable = Not Environment.HasShutdownStarted AndAlso Not AppDomain.CurrentDomain.IsFinalizingForUnload()
                _isChecked = True
            End If
            Return _isUsable
        End Function

        ''' <summary>
        ''' Forgets the kept answer, so the next CheckState looks at the host again.
        ''' </summary>
        Friend Shared Sub Reset()
            _isChecked = False
        End Sub
    End Class
End Namespace
