Namespace My
''' <summary>The add-in's settings; it declares none of its own.</summary>
Friend NotInheritable Class MySettings
    Friend Shared ReadOnly Property [Default] As New MySettings()
End Class
End Namespace
