' Validates license files for a LicenseProvider subclass and exposes thin shared wrappers over
' framework and helper calls. TryValidateLicense works out where to look from the supplied
' settings' UserName: either one exact file, optionally under a special folder, or every file
' matching a search pattern. It loads each candidate into a fresh settings object and accepts it
' only if its activation key matches the expected one. Blocked candidates must also pass a
' notes-key check or a hardware-profile comparison. An accepted candidate replaces the instance's
' active license after the previous one is cleared, and its raw file bytes are cached in shared
' state. The shared members after ReadFileBytes each forward one call, casting their Object
' arguments to the type that call expects.
Imports System.ComponentModel
Imports App.Caching

Namespace Licensing
Partial Class FileLicenseProvider
    Inherits LicenseProvider

    ''' <summary>
    ''' These counters are Shared, so every provider instance in the process reads and writes the
    ''' same values.
    ''' </summary>
    Shared _minorVersion As Integer = 0, _majorVersion As Integer = 1, _buildNumber As Integer = 1, _operationCounter As Integer = 1
    ''' <summary>
    ''' Nine of these strings are refilled by TryValidateLicense each time it checks a blocked
    ''' candidate. They hold the last values computed, so after a validation they reflect that
    ''' candidate's flags and are not reset between calls.
    ''' </summary>
    Shared _defaultSubKey As String = "", _hostName As String = "", _hostAddress As String = "", _hostDomain As String = "", _hostUser As String = "", _hostProduct As String = "", _companyName As String = "", _licenseSignature As String = "", _displayName As String = ""
    ''' <summary>
    ''' The initial value of _expiryDays equals Integer.MaxValue.
    ''' </summary>
    Shared _expiryDays As Integer = 2147483647, _failureCount As Integer = 0, _payloadText As String = ""

    ''' <summary>
    ''' Both dates are set once, when the type is initialised, to the clock time at that moment, not
    ''' to the time of any later validation.
    ''' </summary>
    Shared _issueDate As DateTime = System.DateTime.Now, _expiryDate As DateTime = System.DateTime.Now
    ''' <summary>
    ''' This field is per instance, unlike the shared state around it. It starts as Nothing, since
    ''' an empty settings object reads the hidden string table, and where that fails the provider
    ''' could not be created at all.
    ''' </summary>
    Dim _activeLicense As HardwareIdentifier.CacheSettings
    ''' <summary>
    ''' These flags are Shared, so one value is seen by all instances.
    ''' </summary>
    Shared _isTrial As Boolean = False, _isLoaded As Boolean = False, _isBlocked As Boolean = False
    ''' <summary>
    ''' Each is a bare Object whose only use can be its identity; New Object carries no other state.
    ''' </summary>
    Shared _licenseData As New Object, _cacheLock As New Object

    ''' <summary>
    ''' Starts as an empty array and is replaced with the full contents of the accepted license
    ''' file. If reading that file fails, the previous contents stay in place even though the
    ''' license is accepted.
    ''' </summary>
    Shared _licenseBytes As Byte() = {}

    ''' <summary>
    ''' Returns True once a candidate file is accepted and installed as _activeLicense, and False
    ''' otherwise. Every rejected candidate has ClearPages called before it is dropped, and the
    ''' accepted one stays live until a later acceptance clears it. A key mismatch or an exception
    ''' in the search loop skips to the next file. A matching key that fails the blocked-state
    ''' checks ends the whole search with False.
    ''' </summary>
    Private Function TryValidateLicense(ByVal e As HardwareIdentifier.CacheSettings) As Boolean
        ' The exact-file branch runs only when UserName is non-empty and lacks this table string.
        ' Every path inside it returns, so the pattern search below runs only when UserName is
        ' empty or contains that string.
        If e.UserName.Length > 0 AndAlso e.UserName.IndexOf(StringTable.StringTable.GetString(7206)) < 0 Then
            ' The default location is the executable's own folder, with UserName taken as the file
            ' name.
            Dim folderPath As String = System.IO.Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath)
            Dim fileName As String = e.UserName
            If fileName.StartsWith(StringTable.StringTable.GetString(27616)) Then
                Try
                    ' The prefix runs up to and includes the first marker. For example, if the
                    ' marker first appears at index 9, prefixLength is 10 and characters 0–9 form
                    ' the prefix. If the marker is absent, IndexOf gives -1, prefixLength is 0,
                    ' the folder name is empty, and Enum.Parse throws.
                    Dim prefixLength = fileName.IndexOf(StringTable.StringTable.GetString(13174)) + 1
                    ' Stripping three table strings out of the prefix leaves only the bare enum
                    ' member name.
                    Dim folderName = fileName.Substring(0, prefixLength).Replace(StringTable.StringTable.GetString(27560), "").Replace(StringTable.StringTable.GetString(16784), "").Replace(StringTable.StringTable.GetString(13174), "")

                    ' Parsing ignores case. An unknown name throws, and the empty Catch then keeps
                    ' the executable folder and the raw UserName.
                    Dim specialFolder As System.Environment.SpecialFolder = CType(System.Enum.Parse(GetType(System.Environment.SpecialFolder), folderName, True), Environment.SpecialFolder)
                    ' The remainder after the prefix is appended with no separator added, so any
                    ' separator has to come from the remainder itself.
                    Dim fullPath As String = System.Environment.GetFolderPath(specialFolder).ToString & fileName.Substring(prefixLength)
                    ' If the split string is missing, LastIndexOf gives -1 and Substring throws
                    ' here, before either variable is changed. The folder and the file name are
                    ' therefore updated together or not at all.
                    folderPath = fullPath.Substring(0, fullPath.LastIndexOf(StringTable.StringTable.GetString(476)))
                    fileName = fullPath.Substring(fullPath.LastIndexOf(StringTable.StringTable.GetString(476)) + 1)
                Catch
                End Try
            End If

            ' A missing file returns False at once; the exact-file branch never falls back to the
            ' pattern search.
            If System.IO.File.Exists(folderPath & StringTable.StringTable.GetString(476) & fileName) = True Then
                Try
                    Dim candidate As New HardwareIdentifier.CacheSettings()
                    ' The new settings object is filled from the file using e's IsEncrypted flag,
                    ' with e itself also passed in.
                    candidate.LoadFileOrReset(folderPath & StringTable.StringTable.GetString(476) & fileName, e.IsEncrypted, e)
                    Dim keyMatches As Boolean = True
                    ' Every byte of the candidate key is compared at the same index in e's key,
                    ' without an early exit. An exception from this indexing lands in the outer
                    ' Catch, which returns False.
                    For keyIndex As Integer = 0 To candidate.Activation.GetKeyBytes().Length - 1
                        If e.Activation.GetKeyBytes()(keyIndex) <> candidate.Activation.GetKeyBytes()(keyIndex) Then
                            keyMatches = False
                        End If
                    Next
                    ' Keys shorter than 32 bytes are rejected even when every byte matched. For
                    ' example, a 16-byte key equal to e's first 16 bytes still fails.
                    If candidate.Activation.GetKeyBytes().Length < 32 Then keyMatches = False
                    If keyMatches = False Then
                        candidate.ClearPages()
                        Return False
                    End If
                    ' Only blocked candidates face the further checks. Any other candidate with a
                    ' matching key goes straight to acceptance below.
                    If candidate.IsBlocked = True Then
                        _defaultSubKey = HardwareIdentifier.FieldLabels.GetBaseKey()
                        ' The seven generators each receive the same four candidate flags, so the
                        ' strings depend on those flags only, plus whatever the helpers read
                        ' themselves.
                        _hostName = HardwareIdentifier.FieldLabels.GenerateStandardKey(candidate.CheckRegistry, candidate.AllowOffline, candidate.CheckClock, candidate.IsActivated)
                        _hostAddress = HardwareIdentifier.FieldLabels.GenerateAlternateKey(candidate.CheckRegistry, candidate.AllowOffline, candidate.CheckClock, candidate.IsActivated)
                        _hostDomain = HardwareIdentifier.FieldLabels.GenerateExtendedKey(candidate.CheckRegistry, candidate.AllowOffline, candidate.CheckClock, candidate.IsActivated)
                        _hostUser = HardwareIdentifier.FieldLabels.ComputeBasicKey(candidate.CheckRegistry, candidate.AllowOffline, candidate.CheckClock, candidate.IsActivated)
                        _hostProduct = HardwareIdentifier.FieldLabels.ComputeLegacyKey(candidate.CheckRegistry, candidate.AllowOffline, candidate.CheckClock, candidate.IsActivated)
                        _companyName = HardwareIdentifier.FieldLabels.ComputeCompactKey(candidate.CheckRegistry, candidate.AllowOffline, candidate.CheckClock, candidate.IsActivated)
                        _licenseSignature = HardwareIdentifier.FieldLabels.ComputeSecureKey(candidate.CheckRegistry, candidate.AllowOffline, candidate.CheckClock, candidate.IsActivated)
                        _displayName = HardwareIdentifier.FieldLabels.GetDefaultKey()
                        ' When the default key equals this table string, _displayName falls back
                        ' to the compact key, so the two fields compare the same in the checks
                        ' below.
                        If _displayName = StringTable.StringTable.GetString(15148) Then _displayName = _companyName
                        ' With no stored document, Notes is the only possible proof. An empty
                        ' Notes rejects the candidate, and every path in this block returns.
                        If candidate.Document Is Nothing Then
                            If candidate.Notes.Length > 0 Then
                                ' OrElse tests ValidateKeyFormat first and reaches the nine string
                                ' comparisons only when it fails. These use VB's = operator, so
                                ' they follow the Option Compare setting in force.
                                If HardwareIdentifier.FieldLabels.ValidateKeyFormat(candidate.Notes, candidate.CheckRegistry, candidate.AllowOffline, candidate.CheckClock, candidate.IsActivated) = True OrElse _defaultSubKey.ToString = candidate.Notes.ToString OrElse _hostName.ToString = candidate.Notes.ToString OrElse _hostAddress.ToString = candidate.Notes.ToString OrElse _hostDomain.ToString = candidate.Notes.ToString OrElse _hostUser.ToString = candidate.Notes.ToString OrElse _hostProduct.ToString = candidate.Notes.ToString OrElse _companyName.ToString = candidate.Notes.ToString OrElse _licenseSignature.ToString = candidate.Notes.ToString OrElse _displayName.ToString = candidate.Notes.ToString Then
                                    ' The previous active license is cleared before being
                                    ' replaced, so only one loaded candidate stays live at a time.
                                    If _activeLicense Is Nothing = False Then _activeLicense.ClearPages()
                                    _activeLicense = candidate
                                    Try
                                        ' A read failure here is swallowed. The license is still
                                        ' accepted, and _licenseBytes keeps its old contents.
                                        _licenseBytes = ReadFileBytes(folderPath & StringTable.StringTable.GetString(476) & fileName)
                                    Catch
                                    End Try
                                    Return True
                                Else
                                    candidate.ClearPages()
                                    Return False
                                End If
                            Else
                                candidate.ClearPages()
                                Return False
                            End If
                        End If
                        ' Reached only when Document is set. A non-empty Notes then decides the
                        ' result by the same key test, and the hardware profile is not consulted.
                        If candidate.Notes.Length > 0 Then
                            If HardwareIdentifier.FieldLabels.ValidateKeyFormat(candidate.Notes, candidate.CheckRegistry, candidate.AllowOffline, candidate.CheckClock, candidate.IsActivated) = True OrElse _defaultSubKey.ToString = candidate.Notes.ToString OrElse _hostName.ToString = candidate.Notes.ToString OrElse _hostAddress.ToString = candidate.Notes.ToString OrElse _hostDomain.ToString = candidate.Notes.ToString OrElse _hostUser.ToString = candidate.Notes.ToString OrElse _hostProduct.ToString = candidate.Notes.ToString OrElse _companyName.ToString = candidate.Notes.ToString OrElse _licenseSignature.ToString = candidate.Notes.ToString OrElse _displayName.ToString = candidate.Notes.ToString Then
                                If _activeLicense Is Nothing = False Then _activeLicense.ClearPages()
                                _activeLicense = candidate
                                Try
                                    _licenseBytes = ReadFileBytes(folderPath & StringTable.StringTable.GetString(476) & fileName)
                                Catch
                                End Try
                                Return True
                            Else
                                candidate.ClearPages()
                                Return False
                            End If
                        Else
                            ' An empty Notes with a stored document means the stored hardware
                            ' profile must match the one collected now.
                            Dim currentProfile As HardwareIdentifier.CacheStatistics = HardwareIdentifier.CollectHardwareProfile()
                            ' Differing entry counts reject the candidate before any entry is
                            ' read, which keeps the paired GetItem calls below in range.
                            If currentProfile.GetEntries().Count <> candidate.Document.GetEntries().Count Then
                                candidate.ClearPages()
                                Return False
                            End If
                            For entryIndex As Integer = 0 To currentProfile.GetEntries().Count - 1
                                Dim currentEntry = currentProfile.GetEntries().GetItem(entryIndex)
                                Dim storedEntry = candidate.Document.GetEntries().GetItem(entryIndex)
                                If currentEntry.GetValueCount() <> storedEntry.GetValueCount() Then
                                    candidate.ClearPages()
                                    Return False
                                End If
                                ' Names are compared after trimming, so " Disk " and "Disk" count
                                ' as equal.
                                If currentEntry.Name.Trim.ToString <> storedEntry.Name.Trim.ToString Then
                                    candidate.ClearPages()
                                    Return False
                                End If
                                For fieldIndex As Integer = 0 To currentEntry.GetValueCount() - 1
                                    ' A field is compared only when both texts are non-Nothing. A
                                    ' Nothing on either side counts as a match, and trimmed texts
                                    ' such as "A1 " and "A1" also match.
                                    If currentEntry.GetValue(fieldIndex).GetText() IsNot Nothing AndAlso storedEntry.GetValue(fieldIndex).GetText() IsNot Nothing AndAlso currentEntry.GetValue(fieldIndex).GetText().Trim.ToString <> storedEntry.GetValue(fieldIndex).GetText().Trim.ToString Then
                                        candidate.ClearPages()
                                        Return False
                                    End If
                                Next
                            Next
                        End If
                    End If
                    ' The shared acceptance path, reached by non-blocked candidates and by blocked
                    ' ones whose hardware profile matched.
                    If _activeLicense Is Nothing = False Then _activeLicense.ClearPages()
                    _activeLicense = candidate
                    Try
                        _licenseBytes = ReadFileBytes(folderPath & StringTable.StringTable.GetString(476) & fileName)
                    Catch
                    End Try
                    Return True
                Catch
                    ' Any exception while loading or checking the exact file turns into False, not
                    ' a search of other files.
                    Return False
                End Try
            Else
                Return False
            End If
        End If
        ' Without a UserName, the pattern comes from the string table. Otherwise UserName itself
        ' is used as the pattern.
        Dim searchPattern As String = StringTable.StringTable.GetString(28154)
        If e.UserName.Length > 0 Then
            searchPattern = e.UserName
        End If
        Dim searchFolder As String = System.IO.Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath)
        Dim searchName As String = e.UserName
        ' The same special-folder prefix parsing as above, but a successful parse also narrows the
        ' pattern to the file-name part.
        If searchName.StartsWith(StringTable.StringTable.GetString(27616)) Then
            Try
                Dim prefixLength = searchName.IndexOf(StringTable.StringTable.GetString(13174)) + 1
                Dim folderName = searchName.Substring(0, prefixLength).Replace(StringTable.StringTable.GetString(27560), "").Replace(StringTable.StringTable.GetString(16784), "").Replace(StringTable.StringTable.GetString(13174), "")

                Dim specialFolder As System.Environment.SpecialFolder = CType(System.Enum.Parse(GetType(System.Environment.SpecialFolder), folderName, True), Environment.SpecialFolder)
                Dim fullPath As String = System.Environment.GetFolderPath(specialFolder).ToString & searchName.Substring(prefixLength)
                searchFolder = fullPath.Substring(0, fullPath.LastIndexOf(StringTable.StringTable.GetString(476)))
                searchName = fullPath.Substring(fullPath.LastIndexOf(StringTable.StringTable.GetString(476)) + 1)
                searchPattern = searchName
            Catch
            End Try
        End If

        ' This call sits outside any Try, so an exception from GetFiles, such as a missing folder,
        ' reaches the caller and not the False result.
        Dim licenseFiles As String() = System.IO.Directory.GetFiles(searchFolder, searchPattern)
        ' Files are tried in the order GetFiles returns them, and the first one accepted wins.
        For fileIndex As Integer = 0 To licenseFiles.Length - 1
            Try
                Dim candidate As New HardwareIdentifier.CacheSettings()
                candidate.LoadFileOrReset(licenseFiles(fileIndex), e.IsEncrypted, e)
                Dim keyMatches As Boolean = True
                For keyIndex As Integer = 0 To candidate.Activation.GetKeyBytes().Length - 1
                    If e.Activation.GetKeyBytes()(keyIndex) <> candidate.Activation.GetKeyBytes()(keyIndex) Then
                        keyMatches = False
                    End If
                Next
                If candidate.Activation.GetKeyBytes().Length < 32 Then keyMatches = False
                If keyMatches = False Then
                    candidate.ClearPages()
                    ' A key mismatch is the one rejection that moves on to the next file.
                    Continue For
                End If
                If candidate.IsBlocked = True Then
                    _defaultSubKey = HardwareIdentifier.FieldLabels.GetBaseKey()
                    _hostName = HardwareIdentifier.FieldLabels.GenerateStandardKey(candidate.CheckRegistry, candidate.AllowOffline, candidate.CheckClock, candidate.IsActivated)
                    _hostAddress = HardwareIdentifier.FieldLabels.GenerateAlternateKey(candidate.CheckRegistry, candidate.AllowOffline, candidate.CheckClock, candidate.IsActivated)
                    _hostDomain = HardwareIdentifier.FieldLabels.GenerateExtendedKey(candidate.CheckRegistry, candidate.AllowOffline, candidate.CheckClock, candidate.IsActivated)
                    _hostUser = HardwareIdentifier.FieldLabels.ComputeBasicKey(candidate.CheckRegistry, candidate.AllowOffline, candidate.CheckClock, candidate.IsActivated)
                    _hostProduct = HardwareIdentifier.FieldLabels.ComputeLegacyKey(candidate.CheckRegistry, candidate.AllowOffline, candidate.CheckClock, candidate.IsActivated)
                    _companyName = HardwareIdentifier.FieldLabels.ComputeCompactKey(candidate.CheckRegistry, candidate.AllowOffline, candidate.CheckClock, candidate.IsActivated)
                    _licenseSignature = HardwareIdentifier.FieldLabels.ComputeSecureKey(candidate.CheckRegistry, candidate.AllowOffline, candidate.CheckClock, candidate.IsActivated)
                    _displayName = HardwareIdentifier.FieldLabels.GetDefaultKey()
                    If _displayName = StringTable.StringTable.GetString(15148) Then _displayName = _companyName
                    If candidate.Document Is Nothing Then
                        If candidate.Notes.Length > 0 Then
                            If HardwareIdentifier.FieldLabels.ValidateKeyFormat(candidate.Notes, candidate.CheckRegistry, candidate.AllowOffline, candidate.CheckClock, candidate.IsActivated) = True OrElse _defaultSubKey.ToString = candidate.Notes.ToString OrElse _hostName.ToString = candidate.Notes.ToString OrElse _hostAddress.ToString = candidate.Notes.ToString OrElse _hostDomain.ToString = candidate.Notes.ToString OrElse _hostUser.ToString = candidate.Notes.ToString OrElse _hostProduct.ToString = candidate.Notes.ToString OrElse _companyName.ToString = candidate.Notes.ToString OrElse _licenseSignature.ToString = candidate.Notes.ToString OrElse _displayName.ToString = candidate.Notes.ToString Then
                                If _activeLicense Is Nothing = False Then _activeLicense.ClearPages()
                                _activeLicense = candidate
                                Try
                                    _licenseBytes = ReadFileBytes(licenseFiles(fileIndex))
                                Catch
                                End Try
                                Return True
                            Else
                                candidate.ClearPages()
                                ' Unlike a key mismatch, a failed notes check on a blocked
                                ' candidate ends the search with False, and later files are never
                                ' tried.
                                Return False
                            End If
                        Else
                            candidate.ClearPages()
                            Return False
                        End If
                    End If
                    If candidate.Notes.Length > 0 Then
                        If HardwareIdentifier.FieldLabels.ValidateKeyFormat(candidate.Notes, candidate.CheckRegistry, candidate.AllowOffline, candidate.CheckClock, candidate.IsActivated) = True OrElse _defaultSubKey.ToString = candidate.Notes.ToString OrElse _hostName.ToString = candidate.Notes.ToString OrElse _hostAddress.ToString = candidate.Notes.ToString OrElse _hostDomain.ToString = candidate.Notes.ToString OrElse _hostUser.ToString = candidate.Notes.ToString OrElse _hostProduct.ToString = candidate.Notes.ToString OrElse _companyName.ToString = candidate.Notes.ToString OrElse _licenseSignature.ToString = candidate.Notes.ToString OrElse _displayName.ToString = candidate.Notes.ToString Then
                            If _activeLicense Is Nothing = False Then _activeLicense.ClearPages()
                            _activeLicense = candidate
                            Try
                                _licenseBytes = ReadFileBytes(licenseFiles(fileIndex))
                            Catch
                            End Try
                            Return True
                        Else
                            candidate.ClearPages()
                            Return False
                        End If
                    Else
                        ' The hardware comparison here follows the same rules as in the exact-file
                        ' branch.
                        Dim currentProfile As HardwareIdentifier.CacheStatistics = HardwareIdentifier.CollectHardwareProfile()
                        If currentProfile.GetEntries().Count <> candidate.Document.GetEntries().Count Then
                            candidate.ClearPages()
                            Return False
                        End If
                        For entryIndex As Integer = 0 To currentProfile.GetEntries().Count - 1
                            Dim currentEntry = currentProfile.GetEntries().GetItem(entryIndex)
                            Dim storedEntry = candidate.Document.GetEntries().GetItem(entryIndex)
                            If currentEntry.GetValueCount() <> storedEntry.GetValueCount() Then
                                candidate.ClearPages()
                                Return False
                            End If
                            If currentEntry.Name.Trim.ToString <> storedEntry.Name.Trim.ToString Then
                                candidate.ClearPages()
                                Return False
                            End If
                            For fieldIndex As Integer = 0 To currentEntry.GetValueCount() - 1
                                If currentEntry.GetValue(fieldIndex).GetText() IsNot Nothing AndAlso storedEntry.GetValue(fieldIndex).GetText() IsNot Nothing AndAlso currentEntry.GetValue(fieldIndex).GetText().Trim.ToString <> storedEntry.GetValue(fieldIndex).GetText().Trim.ToString Then
                                    candidate.ClearPages()
                                    Return False
                                End If
                            Next
                        Next
                    End If
                End If
                If _activeLicense Is Nothing = False Then _activeLicense.ClearPages()
                _activeLicense = candidate
                Try
                    _licenseBytes = ReadFileBytes(licenseFiles(fileIndex))
                Catch
                End Try
                Return True
            Catch
                ' A file that cannot be loaded or that throws during the checks is skipped, not
                ' fatal.
                Continue For
            End Try
        Next
        ' Reached when no file matched the pattern or every match was skipped.
        Return False
    End Function
    ''' <summary>
    ''' Reads the whole file into a buffer sized from the stream length, so a zero-length file
    ''' yields an empty array. It relies on a single Read call filling that buffer.
    ''' </summary>
    Private Function ReadFileBytes(ByVal e As String) As Byte()
        Dim stream As New System.IO.FileStream(e, IO.FileMode.Open, IO.FileAccess.Read)
        Dim buffer As Byte() = New Byte(stream.Length - 1) {}
        stream.Read(buffer, 0, buffer.Length)
        stream.Close()
        Return buffer
    End Function

    ''' <summary>
    ''' UseMachineKeyStore is a process-wide static, so the setting applies to every
    ''' RSACryptoServiceProvider created afterwards, not just one instance.
    ''' </summary>
    Friend Shared Sub SetUseMachineKeyStore(ByVal e As Boolean)
        System.Security.Cryptography.RSACryptoServiceProvider.UseMachineKeyStore = e
    End Sub

    ''' <summary>
    ''' Forwards directly to HostBridge.CheckState and returns its result unchanged.
    ''' </summary>
    Friend Shared Function CheckHostState() As Boolean
        Return uKVOoIgAJsstKsiFg1g.HostBridge.CheckState()
    End Function

    Friend Shared Sub ResetHost()
        uKVOoIgAJsstKsiFg1g.HostBridge.Reset()
    End Sub

    Friend Shared Function GetNow() As DateTime
        Return System.DateTime.Now
    End Function

    Friend Shared Function GetTypeFromHandle(ByVal e As System.RuntimeTypeHandle) As System.Type
        Return System.Type.GetTypeFromHandle(e)
    End Function

    Friend Shared Function GetExecutablePath() As Object
        Return System.Windows.Forms.Application.ExecutablePath
    End Function

    ''' <summary>
    ''' DirectCast of a non-String argument throws InvalidCastException. A Nothing argument casts
    ''' fine but then fails on Length.
    ''' </summary>
    Friend Shared Function GetStringLength(ByVal e As Object) As Integer
        Return DirectCast(e, String).Length
    End Function

    Friend Shared Sub InitializeBootstrap()
        App.Core.Bootstrap.Prepare()
    End Sub

    ''' <summary>
    ''' GetManifestResourceStream returns Nothing when no resource has the given name, so callers
    ''' must check the result.
    ''' </summary>
    Friend Shared Function GetResourceStream(ByVal e As Object, ByVal o As Object) As Object
        Return DirectCast(e, System.Reflection.Assembly).GetManifestResourceStream(DirectCast(o, String))
    End Function

    Friend Shared Function GetBaseStream(ByVal e As Object) As Object
        Return DirectCast(e, System.IO.BinaryReader).BaseStream
    End Function

    ''' <summary>
    ''' Setting Position on a stream that cannot seek throws NotSupportedException.
    ''' </summary>
    Friend Shared Sub SetStreamPosition(ByVal e As Object, ByVal o As Long)
        DirectCast(e, System.IO.Stream).Position = o
    End Sub

    Friend Shared Function GetStreamLength(ByVal e As Object) As Long
        Return DirectCast(e, System.IO.Stream).Length
    End Function

    ''' <summary>
    ''' BinaryReader.ReadBytes returns fewer bytes than requested when the stream ends first, so the
    ''' array length must be checked.
    ''' </summary>
    Friend Shared Function ReadBytes2(ByVal e As Object, ByVal o As Integer) As Object
        Return DirectCast(e, System.IO.BinaryReader).ReadBytes(o)
    End Function

    Friend Shared Function GetHostSource() As Object
        Return StringTable.StringTable.GetSource()
    End Function

    ''' <summary>
    ''' The mode has to be set before CreateDecryptor is called, because a transform already created
    ''' does not pick up later changes.
    ''' </summary>
    Friend Shared Sub SetCipherMode(ByVal e As Object, ByVal o As System.Security.Cryptography.CipherMode)
        DirectCast(e, System.Security.Cryptography.SymmetricAlgorithm).Mode = o
    End Sub

    ''' <summary>
    ''' The two extra arguments are passed to CreateDecryptor as the key and the IV byte arrays, in
    ''' that order.
    ''' </summary>
    Friend Shared Function CreateDecryptor2(ByVal e As Object, ByVal o As Object, ByVal x As Object) As Object
        Return DirectCast(e, System.Security.Cryptography.SymmetricAlgorithm).CreateDecryptor(DirectCast(o, Byte()), DirectCast(x, Byte()))
    End Function

    Friend Shared Sub WriteBytes(ByVal e As Object, ByVal o As Object, ByVal x As Integer, ByVal y As Integer)
        DirectCast(e, System.IO.Stream).Write(DirectCast(o, Byte()), x, y)
    End Sub

    ''' <summary>
    ''' FlushFinalBlock writes the padded last block. It must come after the final Write and before
    ''' the output is read, and a second call on the same CryptoStream throws.
    ''' </summary>
    Friend Shared Sub FlushCryptoBlock(ByVal e As Object)
        DirectCast(e, System.Security.Cryptography.CryptoStream).FlushFinalBlock()
    End Sub

    ''' <summary>
    ''' MemoryStream.ToArray still works after the stream is closed, so this can run after
    ''' CloseStream.
    ''' </summary>
    Friend Shared Function ToByteArray(ByVal e As Object) As Object
        Return DirectCast(e, System.IO.MemoryStream).ToArray()
    End Function

    Friend Shared Sub CloseStream(ByVal e As Object)
        DirectCast(e, System.IO.Stream).Close()
    End Sub

    Friend Shared Sub CloseReader(ByVal e As Object)
        DirectCast(e, System.IO.BinaryReader).Close()
    End Sub

    ''' <summary>
    ''' Despite its name, this loads the given bytes into the settings object through LoadFromBytes.
    ''' </summary>
    Friend Shared Sub SetKeyBytes(ByVal e As Object, ByVal o As Object)
        DirectCast(e, HardwareIdentifier.CacheSettings).LoadFromBytes(DirectCast(o, Byte()))
    End Sub

    Friend Shared Function GetObjectType(ByVal e As Object) As System.Type
        Return e.GetType()
    End Function

    Friend Shared Function GetTypeByName(ByVal e As Object, ByVal o As Object, ByVal x As Boolean) As System.Type
        Return DirectCast(e, System.Reflection.Assembly).GetType(DirectCast(o, String), x)
    End Function

    ''' <summary>
    ''' Compares two Type objects with the Type equality operator.
    ''' </summary>
    Friend Shared Function AreTypesEqual(ByVal e As System.Type, ByVal o As System.Type) As Boolean
        Return e = o
    End Function

    Friend Shared Function GetKeyData(ByVal e As Object) As Object
        Return DirectCast(e, HardwareIdentifier.ActivationState).GetKeyData()
    End Function

    ''' <summary>
    ''' Clear releases the resources held by the asymmetric algorithm, so the object should not be
    ''' used after this call.
    ''' </summary>
    Friend Shared Sub ClearAlgorithm(ByVal e As Object)
        DirectCast(e, System.Security.Cryptography.AsymmetricAlgorithm).Clear()
    End Sub

    Friend Shared Sub EnableUiStyles()
        System.Windows.Forms.Application.EnableVisualStyles()
    End Sub

    ''' <summary>
    ''' DoEvents processes queued window messages before returning, so event handlers can run
    ''' re-entrantly inside this call.
    ''' </summary>
    Friend Shared Sub ProcessPendingEvents()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Friend Shared Sub ShowControl(ByVal e As Object)
        DirectCast(e, System.Windows.Forms.Control).Show()
    End Sub

    Friend Shared Sub RedrawControl(ByVal e As Object)
        DirectCast(e, System.Windows.Forms.Control).Invalidate()
    End Sub

    Friend Shared Sub HideControl(ByVal e As Object)
        DirectCast(e, System.Windows.Forms.Control).Hide()
    End Sub

    ''' <summary>
    ''' ShowDialog blocks until the form closes and returns the DialogResult that was set when it
    ''' closed.
    ''' </summary>
    Friend Shared Function ShowFormDialog(ByVal e As Object) As System.Windows.Forms.DialogResult
        Return DirectCast(e, System.Windows.Forms.Form).ShowDialog()
    End Function

    Friend Shared Function GetSpecialFolderPath(ByVal e As System.Environment.SpecialFolder) As Object
        Return System.Environment.GetFolderPath(e)
    End Function

    Friend Shared Function ConcatStrings(ByVal e As Object, ByVal o As Object) As Object
        Return String.Concat(DirectCast(e, String), DirectCast(o, String))
    End Function

    Friend Shared Function DirectoryExists(ByVal e As Object) As Boolean
        Return System.IO.Directory.Exists(DirectCast(e, String))
    End Function

    ''' <summary>
    ''' CreateDirectory also creates any missing parent folders, and it does not fail when the
    ''' directory already exists.
    ''' </summary>
    Friend Shared Function EnsureDirectory(ByVal e As Object) As Object
        Return System.IO.Directory.CreateDirectory(DirectCast(e, String))
    End Function

    Friend Shared Function GetCurrentDomain() As Object
        Return System.AppDomain.CurrentDomain
    End Function

    Friend Shared Function GetBaseDirectory(ByVal e As Object) As Object
        Return DirectCast(e, System.AppDomain).BaseDirectory
    End Function

    ''' <summary>
    ''' ArrayList.Add returns the index at which the item was stored, which is the count before the
    ''' add.
    ''' </summary>
    Friend Shared Function AddToList(ByVal e As Object, ByVal o As Object) As Integer
        Return DirectCast(e, System.Collections.ArrayList).Add(o)
    End Function

    Friend Shared Function GetSetupInformation(ByVal e As Object) As Object
        Return DirectCast(e, System.AppDomain).SetupInformation
    End Function

    Friend Shared Function GetPrivateBinPath(ByVal e As Object) As Object
        Return DirectCast(e, System.AppDomainSetup).PrivateBinPath
    End Function

    ''' <summary>
    ''' AppDomain.GetData returns Nothing for a name that has no stored value.
    ''' </summary>
    Friend Shared Function GetDomainData(ByVal e As Object, ByVal o As Object) As Object
        Return DirectCast(e, System.AppDomain).GetData(DirectCast(o, String))
    End Function

    Friend Shared Function GetListItem(ByVal e As Object, ByVal o As Integer) As Object
        Return DirectCast(e, System.Collections.ArrayList)(o)
    End Function

    Friend Shared Function GetListCount(ByVal e As Object) As Integer
        Return DirectCast(e, System.Collections.ArrayList).Count
    End Function

    Friend Shared Function GetDirectoryPath(ByVal e As Object) As Object
        Return System.IO.Path.GetDirectoryName(DirectCast(e, String))
    End Function

    Friend Shared Function GetAssemblyLocation(ByVal e As Object) As Object
        Return DirectCast(e, System.Reflection.Assembly).Location
    End Function

    Friend Shared Function StartsWithText(ByVal e As Object, ByVal o As Object) As Boolean
        Return DirectCast(e, String).StartsWith(DirectCast(o, String))
    End Function

    Friend Shared Function IndexOfText(ByVal e As Object, ByVal o As Object) As Integer
        Return DirectCast(e, String).IndexOf(DirectCast(o, String))
    End Function

    ''' <summary>
    ''' The second argument is a length, not an end index, so start plus length must stay within the
    ''' string.
    ''' </summary>
    Friend Shared Function SubstringAt(ByVal e As Object, ByVal o As Integer, ByVal x As Integer) As Object
        Return DirectCast(e, String).Substring(o, x)
    End Function

    Friend Shared Function ReplaceText(ByVal e As Object, ByVal o As Object, ByVal x As Object) As Object
        Return DirectCast(e, String).Replace(DirectCast(o, String), DirectCast(x, String))
    End Function

    ''' <summary>
    ''' The Boolean argument is Enum.Parse's ignore-case flag.
    ''' </summary>
    Friend Shared Function ParseEnum(ByVal e As System.Type, ByVal o As Object, ByVal x As Boolean) As Object
        Return System.Enum.Parse(e, DirectCast(o, String), x)
    End Function

    Friend Shared Function SubstringFrom(ByVal e As Object, ByVal o As Integer) As Object
        Return DirectCast(e, String).Substring(o)
    End Function

    ''' <summary>
    ''' Returns -1 when the text is absent, and callers taking a Substring at that index must guard
    ''' against it.
    ''' </summary>
    Friend Shared Function LastIndexOfText(ByVal e As Object, ByVal o As Object) As Integer
        Return DirectCast(e, String).LastIndexOf(DirectCast(o, String))
    End Function

    ''' <summary>
    ''' Disposing the timer stops further callbacks from being scheduled, though a callback already
    ''' running may still finish.
    ''' </summary>
    Friend Shared Sub DisposeTimer(ByVal e As Object)
        DirectCast(e, System.Threading.Timer).Dispose()
    End Sub

    Friend Shared Sub ResetStore()
        HardwareIdentifier.LicenseStore.Reset()
    End Sub

    Friend Shared Function GetKeyBytes(ByVal e As Object) As Object
        Return DirectCast(e, HardwareIdentifier.ActivationState).GetKeyBytes()
    End Function

    ''' <summary>
    ''' Casts the argument to a byte array and returns the result of HardwareIdentifier.EncodeBytes.
    ''' </summary>
    Friend Shared Function CreateFromBytes(ByVal e As Object) As Object
        Return HardwareIdentifier.EncodeBytes(DirectCast(e, Byte()))
    End Function

End Class
End Namespace
