Imports System.ComponentModel

Namespace Licensing
Partial Friend Class FileLicenseProvider
    Inherits LicenseProvider
    ''' <summary>
    ''' Checks a licence held in memory against LicenceObj and, when it passes, makes it the active
    ''' licence. The bytes are loaded into a new CacheSettings using LicenceObj's encryption
    ''' setting. Its activation key must then match LicenceObj's key byte for byte and be at least
    ''' 32 bytes long. A blocked licence must also pass the Notes test or, with empty Notes and a
    ''' hardware Document, match this machine's hardware profile. Any exception on the way ends in
    ''' False.
    ''' </summary>
    Private Function ValidateLicenseBytes(ByVal LicenceObj As App.Caching.HardwareIdentifier.CacheSettings, ByVal LicenseData() As Byte) As Boolean
        Try
            Dim LogObj As New App.Caching.HardwareIdentifier.CacheSettings
            ' LicenceObj is passed in along with its IsEncrypted flag, and what is loaded fills
            ' LogObj, not LicenceObj, so the two can be compared afterwards.
            LogObj.LoadBytesOrReset(LicenseData, LicenceObj.IsEncrypted, LicenceObj)
            Dim ResultCompareID = True
            ' Every byte is compared and the loop never stops early, so a single differing byte
            ' leaves ResultCompareID False. The loop runs over LogObj's key length. If
            ' LicenceObj's key is shorter, the index throws and the outer Catch returns False.
            For counterf As Integer = 0 To LogObj.Activation.GetKeyBytes().Length - 1
                If LogObj.Activation.GetKeyBytes()(counterf) <> LicenceObj.Activation.GetKeyBytes()(counterf) Then
                    ResultCompareID = False
                End If
            Next
            ' Checked after the loop: a key shorter than 32 bytes fails even when every byte
            ' matched. An empty key skips the loop entirely and fails here as well.
            If LogObj.Activation.GetKeyBytes().Length < 32 Then
                ResultCompareID = False
            End If
            If ResultCompareID = False Then
                ' Each rejected LogObj gets ClearPages before the method returns, as it does in
                ' every failing branch below.
                LogObj.ClearPages()
                Return False
            End If
            ' Only a blocked licence goes through the Notes and hardware tests. One that is not
            ' blocked skips them and goes straight to being accepted at the end.
            If LogObj.IsBlocked = True Then
                ' These nine values are class fields, not locals. Each blocked check overwrites
                ' them, and they keep their last values after the method returns. The seven in
                ' between are all derived from the same four flags of LogObj.
                _defaultSubKey = App.Caching.HardwareIdentifier.FieldLabels.GetBaseKey()
                _hostName = App.Caching.HardwareIdentifier.FieldLabels.GenerateStandardKey(LogObj.CheckRegistry, LogObj.AllowOffline, LogObj.CheckClock, LogObj.IsActivated)
                _hostAddress = App.Caching.HardwareIdentifier.FieldLabels.GenerateAlternateKey(LogObj.CheckRegistry, LogObj.AllowOffline, LogObj.CheckClock, LogObj.IsActivated)
                _hostDomain = App.Caching.HardwareIdentifier.FieldLabels.GenerateExtendedKey(LogObj.CheckRegistry, LogObj.AllowOffline, LogObj.CheckClock, LogObj.IsActivated)
                _hostUser = App.Caching.HardwareIdentifier.FieldLabels.ComputeBasicKey(LogObj.CheckRegistry, LogObj.AllowOffline, LogObj.CheckClock, LogObj.IsActivated)
                _hostProduct = App.Caching.HardwareIdentifier.FieldLabels.ComputeLegacyKey(LogObj.CheckRegistry, LogObj.AllowOffline, LogObj.CheckClock, LogObj.IsActivated)
                _companyName = App.Caching.HardwareIdentifier.FieldLabels.ComputeCompactKey(LogObj.CheckRegistry, LogObj.AllowOffline, LogObj.CheckClock, LogObj.IsActivated)
                _licenseSignature = App.Caching.HardwareIdentifier.FieldLabels.ComputeSecureKey(LogObj.CheckRegistry, LogObj.AllowOffline, LogObj.CheckClock, LogObj.IsActivated)
                _displayName = App.Caching.HardwareIdentifier.FieldLabels.GetDefaultKey()
                ' When the default key equals that table string, the compact key stands in as the
                ' display name, so the Notes test then compares against _companyName twice.
                If _displayName = StringTable.StringTable.GetString(15148) Then
                    _displayName = _companyName
                End If
                ' With no hardware Document, the Notes must be non-empty and must pass the test;
                ' nothing is compared with the machine on this path.
                If LogObj.Document Is Nothing Then
                    If LogObj.Notes.Length > 0 Then
                        ' Notes pass when ValidateKeyFormat accepts them or when their text equals
                        ' any of the nine keys just computed; OrElse stops at the first match.
                        If App.Caching.HardwareIdentifier.FieldLabels.ValidateKeyFormat(LogObj.Notes, LogObj.CheckRegistry, LogObj.AllowOffline, LogObj.CheckClock, LogObj.IsActivated) OrElse _defaultSubKey.ToString = LogObj.Notes.ToString OrElse _hostName.ToString = LogObj.Notes.ToString OrElse _hostAddress.ToString = LogObj.Notes.ToString OrElse _hostDomain.ToString = LogObj.Notes.ToString OrElse _hostUser.ToString = LogObj.Notes.ToString OrElse _hostProduct.ToString = LogObj.Notes.ToString OrElse _companyName.ToString = LogObj.Notes.ToString OrElse _licenseSignature.ToString = LogObj.Notes.ToString OrElse _displayName.ToString = LogObj.Notes.ToString Then
                            ' The licence being replaced gets ClearPages before the new one takes
                            ' its place, so only the newest CacheSettings is left active.
                            If _activeLicense IsNot Nothing Then
                                _activeLicense.ClearPages()
                            End If
                            _activeLicense = LogObj
                            Try
                                ' The caller's array reference is what gets stored; on the file
                                ' paths below, the bytes are read from disk instead.
                                _licenseBytes = LicenseData
                            Catch
                            End Try
                            Return True
                        Else
                            LogObj.ClearPages()
                            Return False
                        End If
                    Else
                        ' A blocked licence with neither a Document nor Notes is always refused.
                        LogObj.ClearPages()
                        Return False
                    End If
                Else
                    ' With a hardware Document, non-empty Notes decide the result alone. Passing
                    ' Notes accept the licence without any hardware comparison, and failing Notes
                    ' reject it.
                    If LogObj.Notes.Length > 0 Then
                        If App.Caching.HardwareIdentifier.FieldLabels.ValidateKeyFormat(LogObj.Notes, LogObj.CheckRegistry, LogObj.AllowOffline, LogObj.CheckClock, LogObj.IsActivated) OrElse _defaultSubKey.ToString = LogObj.Notes.ToString OrElse _hostName.ToString = LogObj.Notes.ToString OrElse _hostAddress.ToString = LogObj.Notes.ToString OrElse _hostDomain.ToString = LogObj.Notes.ToString OrElse _hostUser.ToString = LogObj.Notes.ToString OrElse _hostProduct.ToString = LogObj.Notes.ToString OrElse _companyName.ToString = LogObj.Notes.ToString OrElse _licenseSignature.ToString = LogObj.Notes.ToString OrElse _displayName.ToString = LogObj.Notes.ToString Then
                            If _activeLicense IsNot Nothing Then
                                _activeLicense.ClearPages()
                            End If
                            _activeLicense = LogObj
                            Try
                                _licenseBytes = LicenseData
                            Catch
                            End Try
                            Return True
                        Else
                            LogObj.ClearPages()
                            Return False
                        End If
                    Else
                        'Заполнение всеми компонентами

                        Dim NumsListObj = App.Caching.HardwareIdentifier.CollectHardwareProfile()
                        ' Only with empty Notes is the stored Document compared with the profile
                        ' collected from this machine now. The number of entries must be equal
                        ' first.
                        If NumsListObj.GetEntries().Count <> LogObj.Document.GetEntries().Count Then
                            LogObj.ClearPages()
                            Return False
                        End If

                        ' Entries are paired by position, not looked up by name, so the same
                        ' entries in a different order fail on the name check.
                        For Ilocount As Integer = 0 To NumsListObj.GetEntries().Count - 1
                            Dim KLevel As App.Caching.HardwareIdentifier.HardwareEntry = NumsListObj.GetEntries().GetItem(Ilocount)
                            Dim OLevel As App.Caching.HardwareIdentifier.HardwareEntry = LogObj.Document.GetEntries().GetItem(Ilocount)
                            ' For example, an entry holding 2 values on this machine and 3 in the
                            ' licence fails here, before any text is compared.
                            If KLevel.GetValueCount() <> OLevel.GetValueCount() Then
                                LogObj.ClearPages()
                                Return False
                            End If
                            ' Names are compared after trimming, so leading or trailing spaces on
                            ' either side make no difference.
                            If KLevel.Name.Trim.ToString <> OLevel.Name.Trim.ToString Then
                                LogObj.ClearPages()
                                Return False
                            End If
                            For icou As Integer = 0 To KLevel.GetValueCount() - 1
                                ' A value is compared only when both sides have text. A Nothing on
                                ' either side is skipped and never causes a failure.
                                If KLevel.GetValue(icou).GetText() IsNot Nothing AndAlso OLevel.GetValue(icou).GetText() IsNot Nothing Then
                                    If KLevel.GetValue(icou).GetText().Trim.ToString <> OLevel.GetValue(icou).GetText().Trim.ToString Then
                                        LogObj.ClearPages()
                                        Return False
                                    End If
                                End If

                            Next
                        Next

                    End If
                End If
            End If

            ' Reached when the licence is not blocked, or when every hardware entry has matched.
            ' It is then accepted in the same way as in the Notes branches.
            If _activeLicense IsNot Nothing Then
                _activeLicense.ClearPages()
            End If
            _activeLicense = LogObj
            Try
                _licenseBytes = LicenseData
            Catch
            End Try
            Return True
        Catch ex As Exception
            ' Any exception while loading or comparing ends as a refusal, and LogObj is not
            ' cleared on this path.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Finds a licence file in the folder LookingString and checks it by the same steps as
    ''' ValidateLicenseBytes, storing the file's bytes when it passes. If UserName is set and does
    ''' not contain the table string, only that one file is tried. Otherwise, every file matching a
    ''' search pattern is tried in turn.
    ''' </summary>
    Private Function ValidateLicenseInDirectory(ByVal LicenceObj As App.Caching.HardwareIdentifier.CacheSettings, ByVal LookingString As String) As Boolean

        Dim firBuf As String

        ' An empty UserName, or one that contains that table string, skips the single-file path
        ' and falls through to the folder search further down.
        If LicenceObj.UserName.Length > 0 Then
            ' The empty Then branch means a match does nothing here. Control continues to the
            ' search, with UserName used as the pattern.
            If LicenceObj.UserName.IndexOf(StringTable.StringTable.GetString(7206)) >= 0 Then
            Else
                ' The path joins LookingString, the table string and UserName exactly as given,
                ' with no separator added. If the file is missing, the method returns False
                ' without searching the folder.
                If IO.File.Exists(LookingString & StringTable.StringTable.GetString(476) & LicenceObj.UserName) Then
                    Try
                        Dim LogObj As New App.Caching.HardwareIdentifier.CacheSettings
                        ' The same load as in ValidateLicenseBytes, but read from the file path.
                        LogObj.LoadFileOrReset(LookingString & StringTable.StringTable.GetString(476) & LicenceObj.UserName, LicenceObj.IsEncrypted, LicenceObj)
                        Dim ResultCompareID = True
                        ' The same full byte comparison as above. An index past the end of
                        ' LicenceObj's key is caught by the Catch below, which refuses.
                        For counterf As Integer = 0 To LogObj.Activation.GetKeyBytes().Length - 1
                            If LogObj.Activation.GetKeyBytes()(counterf) <> LicenceObj.Activation.GetKeyBytes()(counterf) Then
                                ResultCompareID = False
                            End If
                        Next
                        ' A key shorter than 32 bytes is refused even if all its bytes matched.
                        If LogObj.Activation.GetKeyBytes().Length < 32 Then
                            ResultCompareID = False
                        End If
                        If ResultCompareID = False Then
                            LogObj.ClearPages()
                            Return False
                        End If
                        ' Only a blocked licence is tested further; one that is not blocked is
                        ' accepted at the end of this Try.
                        If LogObj.IsBlocked = True Then
                            ' Overwrites the same nine class fields as the in-memory check, from
                            ' this file's four flags.
                            _defaultSubKey = App.Caching.HardwareIdentifier.FieldLabels.GetBaseKey()
                            _hostName = App.Caching.HardwareIdentifier.FieldLabels.GenerateStandardKey(LogObj.CheckRegistry, LogObj.AllowOffline, LogObj.CheckClock, LogObj.IsActivated)
                            _hostAddress = App.Caching.HardwareIdentifier.FieldLabels.GenerateAlternateKey(LogObj.CheckRegistry, LogObj.AllowOffline, LogObj.CheckClock, LogObj.IsActivated)
                            _hostDomain = App.Caching.HardwareIdentifier.FieldLabels.GenerateExtendedKey(LogObj.CheckRegistry, LogObj.AllowOffline, LogObj.CheckClock, LogObj.IsActivated)
                            _hostUser = App.Caching.HardwareIdentifier.FieldLabels.ComputeBasicKey(LogObj.CheckRegistry, LogObj.AllowOffline, LogObj.CheckClock, LogObj.IsActivated)
                            _hostProduct = App.Caching.HardwareIdentifier.FieldLabels.ComputeLegacyKey(LogObj.CheckRegistry, LogObj.AllowOffline, LogObj.CheckClock, LogObj.IsActivated)
                            _companyName = App.Caching.HardwareIdentifier.FieldLabels.ComputeCompactKey(LogObj.CheckRegistry, LogObj.AllowOffline, LogObj.CheckClock, LogObj.IsActivated)
                            _licenseSignature = App.Caching.HardwareIdentifier.FieldLabels.ComputeSecureKey(LogObj.CheckRegistry, LogObj.AllowOffline, LogObj.CheckClock, LogObj.IsActivated)
                            _displayName = App.Caching.HardwareIdentifier.FieldLabels.GetDefaultKey()
                            If _displayName = StringTable.StringTable.GetString(15148) Then
                                _displayName = _companyName
                            End If
                            If LogObj.Document Is Nothing Then
                                If LogObj.Notes.Length > 0 Then
                                    ' Passes if ValidateKeyFormat accepts the Notes or if they
                                    ' equal any of the nine keys.
                                    If App.Caching.HardwareIdentifier.FieldLabels.ValidateKeyFormat(LogObj.Notes, LogObj.CheckRegistry, LogObj.AllowOffline, LogObj.CheckClock, LogObj.IsActivated) OrElse _defaultSubKey.ToString = LogObj.Notes.ToString OrElse _hostName.ToString = LogObj.Notes.ToString OrElse _hostAddress.ToString = LogObj.Notes.ToString OrElse _hostDomain.ToString = LogObj.Notes.ToString OrElse _hostUser.ToString = LogObj.Notes.ToString OrElse _hostProduct.ToString = LogObj.Notes.ToString OrElse _companyName.ToString = LogObj.Notes.ToString OrElse _licenseSignature.ToString = LogObj.Notes.ToString OrElse _displayName.ToString = LogObj.Notes.ToString Then
                                        If _activeLicense IsNot Nothing Then
                                            _activeLicense.ClearPages()
                                        End If
                                        _activeLicense = LogObj
                                        Try
                                            ' The file is read a second time to fill
                                            ' _licenseBytes. If that read throws, the error is
                                            ' swallowed and _licenseBytes keeps its old value,
                                            ' while the licence is still accepted.
                                            _licenseBytes = ReadFileBytes(LookingString & StringTable.StringTable.GetString(476) & LicenceObj.UserName)
                                        Catch
                                        End Try
                                        Return True
                                    Else
                                        LogObj.ClearPages()
                                        Return False
                                    End If
                                Else
                                    LogObj.ClearPages()
                                    Return False
                                End If
                            Else
                                If LogObj.Notes.Length > 0 Then
                                    ' With a Document present, non-empty Notes alone decide the
                                    ' result, and no hardware is compared.
                                    If App.Caching.HardwareIdentifier.FieldLabels.ValidateKeyFormat(LogObj.Notes, LogObj.CheckRegistry, LogObj.AllowOffline, LogObj.CheckClock, LogObj.IsActivated) OrElse _defaultSubKey.ToString = LogObj.Notes.ToString OrElse _hostName.ToString = LogObj.Notes.ToString OrElse _hostAddress.ToString = LogObj.Notes.ToString OrElse _hostDomain.ToString = LogObj.Notes.ToString OrElse _hostUser.ToString = LogObj.Notes.ToString OrElse _hostProduct.ToString = LogObj.Notes.ToString OrElse _companyName.ToString = LogObj.Notes.ToString OrElse _licenseSignature.ToString = LogObj.Notes.ToString OrElse _displayName.ToString = LogObj.Notes.ToString Then
                                        If _activeLicense IsNot Nothing Then
                                            _activeLicense.ClearPages()
                                        End If
                                        _activeLicense = LogObj
                                        Try
                                            _licenseBytes = ReadFileBytes(LookingString & StringTable.StringTable.GetString(476) & LicenceObj.UserName)
                                        Catch
                                        End Try
                                        Return True
                                    Else
                                        LogObj.ClearPages()
                                        Return False
                                    End If
                                Else
                                    'Заполнение всеми компонентами

                                    Dim NumsListObj = App.Caching.HardwareIdentifier.CollectHardwareProfile()
                                    ' With empty Notes the current hardware profile must have as
                                    ' many entries as the stored one.
                                    If NumsListObj.GetEntries().Count <> LogObj.Document.GetEntries().Count Then
                                        LogObj.ClearPages()
                                        Return False
                                    End If

                                    ' Entries are paired by index, and each pair must agree in
                                    ' value count, in trimmed name and in every value where both
                                    ' texts are present.
                                    For Ilocount As Integer = 0 To NumsListObj.GetEntries().Count - 1
                                        Dim KLevel As App.Caching.HardwareIdentifier.HardwareEntry = NumsListObj.GetEntries().GetItem(Ilocount)
                                        Dim OLevel As App.Caching.HardwareIdentifier.HardwareEntry = LogObj.Document.GetEntries().GetItem(Ilocount)
                                        If KLevel.GetValueCount() <> OLevel.GetValueCount() Then
                                            LogObj.ClearPages()
                                            Return False
                                        End If
                                        If KLevel.Name.Trim.ToString <> OLevel.Name.Trim.ToString Then
                                            LogObj.ClearPages()
                                            Return False
                                        End If
                                        For icou As Integer = 0 To KLevel.GetValueCount() - 1
                                            If KLevel.GetValue(icou).GetText() IsNot Nothing AndAlso OLevel.GetValue(icou).GetText() IsNot Nothing Then
                                                If KLevel.GetValue(icou).GetText().Trim.ToString <> OLevel.GetValue(icou).GetText().Trim.ToString Then
                                                    LogObj.ClearPages()
                                                    Return False
                                                End If
                                            End If

                                        Next
                                    Next

                                End If
                            End If
                        End If

                        ' Reached when the file is not blocked or when the hardware matched; the
                        ' previous active licence is cleared and replaced.
                        If _activeLicense IsNot Nothing Then
                            _activeLicense.ClearPages()
                        End If
                        _activeLicense = LogObj
                        Try
                            _licenseBytes = ReadFileBytes(LookingString & StringTable.StringTable.GetString(476) & LicenceObj.UserName)
                        Catch
                        End Try
                        Return True
                    Catch
                        ' Any exception while loading or checking this single file is a refusal;
                        ' there is no fallback to the folder search.
                        Return False
                    End Try
                Else
                    Return False
                End If
            End If
        End If

        ' The search pattern is the table string by default, or UserName when one is set. Arriving
        ' here with a non-empty UserName means it contained the string tested above.
        firBuf = StringTable.StringTable.GetString(28154)
        If LicenceObj.UserName.Length > 0 Then
            firBuf = LicenceObj.UserName
        End If
        ' GetFiles lies outside any Try, so a missing or unreadable folder throws to the caller
        ' instead of returning False.
        Dim files = IO.Directory.GetFiles(LookingString, firBuf)
        ' Files are tried in the order GetFiles returns them, and the first one accepted wins.
        For c As Integer = 0 To files.Length - 1
            Try
                Dim LogObj As New App.Caching.HardwareIdentifier.CacheSettings
                LogObj.LoadFileOrReset(files(c), LicenceObj.IsEncrypted, LicenceObj)
                Dim ResultCompareID = True
                For counterf As Integer = 0 To LogObj.Activation.GetKeyBytes().Length - 1
                    ' The same byte-for-byte key comparison, with the operands in the other order.
                    If LicenceObj.Activation.GetKeyBytes()(counterf) <> LogObj.Activation.GetKeyBytes()(counterf) Then
                        ResultCompareID = False
                    End If
                Next
                If LogObj.Activation.GetKeyBytes().Length < 32 Then
                    ResultCompareID = False
                End If
                ' Unlike the single-file path, a key mismatch here moves on to the next file
                ' instead of refusing outright.
                If ResultCompareID = False Then
                    LogObj.ClearPages()
                    Continue For
                End If
                ' A blocked file that fails the Notes or hardware test returns False at once, so
                ' files later in the list are not tried.
                If LogObj.IsBlocked = True Then
                    _defaultSubKey = App.Caching.HardwareIdentifier.FieldLabels.GetBaseKey()
                    _hostName = App.Caching.HardwareIdentifier.FieldLabels.GenerateStandardKey(LogObj.CheckRegistry, LogObj.AllowOffline, LogObj.CheckClock, LogObj.IsActivated)
                    _hostAddress = App.Caching.HardwareIdentifier.FieldLabels.GenerateAlternateKey(LogObj.CheckRegistry, LogObj.AllowOffline, LogObj.CheckClock, LogObj.IsActivated)
                    _hostDomain = App.Caching.HardwareIdentifier.FieldLabels.GenerateExtendedKey(LogObj.CheckRegistry, LogObj.AllowOffline, LogObj.CheckClock, LogObj.IsActivated)
                    _hostUser = App.Caching.HardwareIdentifier.FieldLabels.ComputeBasicKey(LogObj.CheckRegistry, LogObj.AllowOffline, LogObj.CheckClock, LogObj.IsActivated)
                    _hostProduct = App.Caching.HardwareIdentifier.FieldLabels.ComputeLegacyKey(LogObj.CheckRegistry, LogObj.AllowOffline, LogObj.CheckClock, LogObj.IsActivated)
                    _companyName = App.Caching.HardwareIdentifier.FieldLabels.ComputeCompactKey(LogObj.CheckRegistry, LogObj.AllowOffline, LogObj.CheckClock, LogObj.IsActivated)
                    _licenseSignature = App.Caching.HardwareIdentifier.FieldLabels.ComputeSecureKey(LogObj.CheckRegistry, LogObj.AllowOffline, LogObj.CheckClock, LogObj.IsActivated)
                    _displayName = App.Caching.HardwareIdentifier.FieldLabels.GetDefaultKey()
                    If _displayName = StringTable.StringTable.GetString(15148) Then
                        _displayName = _companyName
                    End If
                    If LogObj.Document Is Nothing Then
                        If LogObj.Notes.Length > 0 Then
                            If App.Caching.HardwareIdentifier.FieldLabels.ValidateKeyFormat(LogObj.Notes, LogObj.CheckRegistry, LogObj.AllowOffline, LogObj.CheckClock, LogObj.IsActivated) OrElse _defaultSubKey.ToString = LogObj.Notes.ToString OrElse _hostName.ToString = LogObj.Notes.ToString OrElse _hostAddress.ToString = LogObj.Notes.ToString OrElse _hostDomain.ToString = LogObj.Notes.ToString OrElse _hostUser.ToString = LogObj.Notes.ToString OrElse _hostProduct.ToString = LogObj.Notes.ToString OrElse _companyName.ToString = LogObj.Notes.ToString OrElse _licenseSignature.ToString = LogObj.Notes.ToString OrElse _displayName.ToString = LogObj.Notes.ToString Then
                                If _activeLicense IsNot Nothing Then
                                    _activeLicense.ClearPages()
                                End If
                                _activeLicense = LogObj
                                Try
                                    ' The bytes stored are re-read from this file; a failed read
                                    ' is ignored and the licence is still accepted.
                                    _licenseBytes = ReadFileBytes(files(c))
                                Catch
                                End Try
                                Return True
                            Else
                                LogObj.ClearPages()
                                Return False
                            End If
                        Else
                            LogObj.ClearPages()
                            Return False
                        End If
                    Else
                        If LogObj.Notes.Length > 0 Then
                            ' Non-empty Notes decide the result alone when a Document is present.
                            If App.Caching.HardwareIdentifier.FieldLabels.ValidateKeyFormat(LogObj.Notes, LogObj.CheckRegistry, LogObj.AllowOffline, LogObj.CheckClock, LogObj.IsActivated) OrElse _defaultSubKey.ToString = LogObj.Notes.ToString OrElse _hostName.ToString = LogObj.Notes.ToString OrElse _hostAddress.ToString = LogObj.Notes.ToString OrElse _hostDomain.ToString = LogObj.Notes.ToString OrElse _hostUser.ToString = LogObj.Notes.ToString OrElse _hostProduct.ToString = LogObj.Notes.ToString OrElse _companyName.ToString = LogObj.Notes.ToString OrElse _licenseSignature.ToString = LogObj.Notes.ToString OrElse _displayName.ToString = LogObj.Notes.ToString Then
                                If _activeLicense IsNot Nothing Then
                                    _activeLicense.ClearPages()
                                End If
                                _activeLicense = LogObj
                                Try
                                    _licenseBytes = ReadFileBytes(files(c))
                                Catch
                                End Try
                                Return True
                            Else
                                LogObj.ClearPages()
                                Return False
                            End If
                        Else
                            'Заполнение всеми компонентами

                            Dim NumsListObj = App.Caching.HardwareIdentifier.CollectHardwareProfile()
                            ' The hardware comparison, with the same order, count, name and value
                            ' rules as the other two checks.
                            If NumsListObj.GetEntries().Count <> LogObj.Document.GetEntries().Count Then
                                LogObj.ClearPages()
                                Return False
                            End If

                            For Ilocount As Integer = 0 To NumsListObj.GetEntries().Count - 1
                                Dim KLevel As App.Caching.HardwareIdentifier.HardwareEntry = NumsListObj.GetEntries().GetItem(Ilocount)
                                Dim OLevel As App.Caching.HardwareIdentifier.HardwareEntry = LogObj.Document.GetEntries().GetItem(Ilocount)
                                If KLevel.GetValueCount() <> OLevel.GetValueCount() Then
                                    LogObj.ClearPages()
                                    Return False
                                End If
                                If KLevel.Name.Trim.ToString <> OLevel.Name.Trim.ToString Then
                                    LogObj.ClearPages()
                                    Return False
                                End If
                                For icou As Integer = 0 To KLevel.GetValueCount() - 1
                                    If KLevel.GetValue(icou).GetText() IsNot Nothing AndAlso OLevel.GetValue(icou).GetText() IsNot Nothing Then
                                        If KLevel.GetValue(icou).GetText().Trim.ToString <> OLevel.GetValue(icou).GetText().Trim.ToString Then
                                            LogObj.ClearPages()
                                            Return False
                                        End If
                                    End If

                                Next
                            Next

                        End If
                    End If
                End If

                ' Acceptance for a file that is not blocked or whose hardware matched: the old
                ' active licence is cleared and replaced by LogObj.
                If _activeLicense IsNot Nothing Then
                    _activeLicense.ClearPages()
                End If
                _activeLicense = LogObj
                Try
                    _licenseBytes = ReadFileBytes(files(c))
                Catch
                End Try
                Return True
            Catch
                ' A file that throws while loading or checking is skipped, and the next file is
                ' tried.
                Continue For
            End Try

        Next

        ' Reached when no file matched the pattern, or when every file was skipped for a key
        ' mismatch or an exception.
        Return False
    End Function

End Class
End Namespace
