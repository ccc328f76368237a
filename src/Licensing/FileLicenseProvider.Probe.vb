Imports System.ComponentModel
Imports App.Caching

Namespace Licensing
Partial Class FileLicenseProvider
    Inherits LicenseProvider

    ''' <summary>
    ''' How the last check ended.
    ''' </summary>
    Friend Enum ProbeState
        NotProbed
        Refused
        Passed
    End Enum

    ''' <summary>
    ''' The provider's check, against the expected settings in CurrentMode. When nothing set them,
    ''' new settings stand in, whose activation key is random, so no licence file matches it.
    ''' Bytes, when given, are checked first as a licence; then the licence files beside the
    ''' executable (TryValidateLicense), then those in the domain's base and private bin folders.
    ''' A place that throws, for example on a hidden string this build cannot read, passes
    ''' nothing. Returns Nothing unless a licence passed.
    ''' </summary>
    Private Function IKFmUmwEqa(ByVal e As Byte()) As License
        _cachedState = ProbeState.Refused
        If CheckHostState() = False Then Return Nothing
        Try
            If CurrentMode Is Nothing Then CurrentMode = New HardwareIdentifier.CacheSettings()
        Catch
            Return Nothing
        End Try

        Dim passed As Boolean = False
        If e IsNot Nothing AndAlso e.Length > 0 Then passed = ValidateLicenseBytes(CurrentMode, e)
        If passed = False Then
            Try
                passed = TryValidateLicense(CurrentMode)
            Catch
            End Try
        End If

        Dim folders As System.Collections.ArrayList = GetDomainFolders()
        For index As Integer = 0 To GetListCount(folders) - 1
            If passed Then Exit For
            Try
                passed = ValidateLicenseInDirectory(CurrentMode, DirectCast(GetListItem(folders, index), String))
            Catch
            End Try
        Next
        If passed = False Then Return Nothing

        _cachedState = ProbeState.Passed
        Return New FileLicense(DirectCast(CreateFromBytes(_licenseBytes), String))
    End Function

    ''' <summary>
    ''' The domain's base folder and each of its private bin folders (relative ones taken from the
    ''' base), without a trailing separator. Folders that do not exist, and the executable's own
    ''' folder, which TryValidateLicense covers, are left out.
    ''' </summary>
    Private Shared Function GetDomainFolders() As System.Collections.ArrayList
        Dim folders As New System.Collections.ArrayList()
        Dim executableFolder As String = DirectCast(GetDirectoryPath(GetExecutablePath()), String)
        Dim baseFolder As String = DirectCast(GetBaseDirectory(GetCurrentDomain()), String)
        Dim candidates As New List(Of String)
        candidates.Add(baseFolder)
        Dim privateBinPath As String = DirectCast(GetPrivateBinPath(GetSetupInformation(GetCurrentDomain())), String)
        If privateBinPath IsNot Nothing Then
            For Each part As String In privateBinPath.Split(";"c)
                If part.Trim().Length > 0 Then candidates.Add(System.IO.Path.Combine(baseFolder, part.Trim()))
            Next
        End If
        For Each folder As String In candidates
            folder = folder.TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar)
            If DirectoryExists(folder) AndAlso String.Compare(folder, executableFolder, True) <> 0 AndAlso Not folders.Contains(folder) Then AddToList(folders, folder)
        Next
        Return folders
    End Function

    ''' <summary>
    ''' The licence GetLicense hands back for an accepted file. Its key is the file's bytes as
    ''' CreateFromBytes encodes them.
    ''' </summary>
    Private NotInheritable Class FileLicense
        Inherits License

        Private ReadOnly _licenseKey As String

        Friend Sub New(ByVal licenseKey As String)
            _licenseKey = licenseKey
        End Sub

        Public Overrides ReadOnly Property LicenseKey() As String
            Get
                Return _licenseKey
            End Get
        End Property

        ''' <summary>
        ''' Holds nothing that needs freeing.
        ''' </summary>
        Public Overrides Sub Dispose()
        End Sub
    End Class

End Class
End Namespace
