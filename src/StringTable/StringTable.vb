Imports System.IO
Imports System.Resources

Namespace StringTable
    ''' <summary>
    ''' The program's hidden string table. Its strings live in the program's own string resource,
    ''' which this build does not hold, so every lookup fails and the callers refuse.
    ''' </summary>
    Friend NotInheritable Class StringTable

        Private Const ResourceName As String = "StringTable.StringTable"

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The program's string resource, or Nothing when the assembly holds none.
        ''' </summary>
        Friend Shared Function GetSource() As Stream
            Return GetType(StringTable).Assembly.GetManifestResourceStream(ResourceName)
        End Function

        ''' <summary>
        ''' Looks up string index in the program's string resource. Without that resource it throws
        ''' MissingManifestResourceException; this build carries no decoder for the resource's
        ''' entries either, so a string is never returned.
        ''' </summary>
        Friend Shared Function GetString(ByVal index As Integer) As String
            Dim source As Stream = GetSource()
            If source Is Nothing Then
                Throw New MissingManifestResourceException("String " & index & " cannot be read: the resource " & ResourceName & " is not in this build.")
            End If
            source.Close()
            Throw New NotSupportedException("String " & index & " cannot be read: this build decodes no hidden strings.")
        End Function
    End Class
End Namespace
