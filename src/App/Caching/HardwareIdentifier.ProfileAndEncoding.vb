Imports System.IO
Imports System.Management
Imports System.Drawing
Namespace App.Caching
Partial Friend NotInheritable Class HardwareIdentifier
    Friend Shared Function CollectHardwareProfile() As CacheStatistics
        Dim profile As New CacheStatistics

        '获取主板序列号
        Dim instances As ManagementObjectCollection = Nothing
        Dim wmiClass As ManagementClass = Nothing
        ' Each hardware query has its own Try, so a failing WMI class leaves only its entry out
        ' and the others are still collected.
        Try
            wmiClass = New ManagementClass("Win32_BaseBoard")
            instances = wmiClass.GetInstances()
            Dim board As ManagementObject
            For Each board In instances
                Dim boardEntry As New HardwareEntry("Win32_BaseBoard")
                ' A missing property is stored as an empty string, so the entry always carries all
                ' three names.
                If board.Properties("SerialNumber").Value IsNot Nothing Then
                    boardEntry.SetValue("SerialNumber", board.Properties("SerialNumber").Value.ToString(), "")
                Else
                    boardEntry.SetValue("SerialNumber", "", "")
                End If
                If board.Properties("Manufacturer").Value IsNot Nothing Then
                    boardEntry.SetValue("Manufacturer", board.Properties("Manufacturer").Value.ToString(), "")
                Else
                    boardEntry.SetValue("Manufacturer", "", "")
                End If
                If board.Properties("Product").Value IsNot Nothing Then
                    boardEntry.SetValue("Product", board.Properties("Product").Value.ToString(), "")
                Else
                    boardEntry.SetValue("Product", "", "")
                End If
                profile.GetEntries().Add(boardEntry)
                ' Only the first board instance is used.
                Exit For
            Next
        Catch
        End Try

        '获取BIOS信息
        Try
            wmiClass = New ManagementClass("Win32_BIOS")
            instances = wmiClass.GetInstances()
            Dim bios As ManagementObject
            For Each bios In instances
                Dim biosEntry As New HardwareEntry("Win32_Bios")
                If bios.Properties("SerialNumber").Value IsNot Nothing Then
                    biosEntry.SetValue("SerialNumber", bios.Properties("SerialNumber").Value.ToString(), "")
                Else
                    biosEntry.SetValue("SerialNumber", "", "")
                End If
                profile.GetEntries().Add(biosEntry)
                Exit For
            Next
        Catch
        End Try

        '获取硬盘序列号，有两种方法
        Dim searcher As ManagementObjectSearcher
        Dim disks As ManagementObjectCollection
        Dim diskModel As String
        Dim diskCaption As String
        Dim diskSerial As String
        Try
            searcher = New ManagementObjectSearcher("Select * From Win32_PhysicalMedia")
            disks = searcher.Get()
            diskModel = ""
            diskCaption = ""
            diskSerial = ""
            ' Only the first physical media is read: the loop exits after the SerialNumber attempt
            ' whether it succeeds or throws. A null Model or Caption throws on ToString and leaves
            ' the empty default.
            For Each media As ManagementObject In disks.OfType(Of ManagementObject)()
                Try
                    diskModel = media("Model").ToString()
                Catch
                End Try
                Try
                    diskCaption = media("Caption").ToString()
                Catch
                End Try
                Try
                    diskSerial = media("SerialNumber").ToString()
                    Exit For
                Catch
                    Exit For
                End Try
            Next
            ' Both disk sources use the "Win32_DiskDrive" label, so consumers see the same entry
            ' name whichever path filled it. An empty media collection still adds an entry with
            ' empty values.
            Dim diskEntry As New HardwareEntry("Win32_DiskDrive")
            If diskSerial IsNot Nothing Then
                diskEntry.SetValue("SerialNumber", diskSerial, "")
            Else
                diskEntry.SetValue("SerialNumber", "", "")
            End If
            If diskCaption IsNot Nothing Then
                diskEntry.SetValue("Caption", diskCaption, "")
            Else
                diskEntry.SetValue("Caption", "", "")
            End If
            If diskModel IsNot Nothing Then
                diskEntry.SetValue("Model", diskModel, "")
            Else
                diskEntry.SetValue("Model", "", "")
            End If
            profile.GetEntries().Add(diskEntry)
        Catch
            ' Reached only when the Win32_PhysicalMedia path throws outside its inner Try blocks,
            ' for example when the query itself fails.
            Try
                wmiClass = New ManagementClass("Win32_DiskDrive")
                instances = wmiClass.GetInstances()
                For Each drive As ManagementObject In instances
                    Dim driveEntry As New HardwareEntry("Win32_DiskDrive")
                    If drive.Properties("SerialNumber").Value IsNot Nothing Then
                        driveEntry.SetValue("SerialNumber", drive.Properties("SerialNumber").Value.ToString(), "")
                    Else
                        driveEntry.SetValue("SerialNumber", "", "")
                    End If
                    If drive.Properties("Caption").Value IsNot Nothing Then
                        driveEntry.SetValue("Caption", drive.Properties("Caption").Value.ToString(), "")
                    Else
                        driveEntry.SetValue("Caption", "", "")
                    End If
                    If drive.Properties("Model").Value IsNot Nothing Then
                        driveEntry.SetValue("Model", drive.Properties("Model").Value.ToString(), "")
                    Else
                        driveEntry.SetValue("Model", "", "")
                    End If
                    profile.GetEntries().Add(driveEntry)
                    Exit For
                Next
            Catch
            End Try
        End Try

        Return profile
    End Function
    Public Function ToDecimalString() As String
        Dim data As Byte() = CollectHardwareReport()
        Dim result As String = ""
        Dim index As Integer = 0
        While index < data.Length
            ' Zero-padding to three digits, e.g. 7 becomes "007", is what lets the decoders split
            ' the string without separators.
            result &= data(index).ToString("d3")
            index += 1
        End While
        Return result
    End Function
    Public Shared Function EncodeDate(value As DateTime) As String
        Dim dateBytes(3) As Byte
        ' The year is split into two bytes because a byte cannot hold it: 2024 becomes 20 and 24,
        ' then month and day follow, four bytes in all.
        dateBytes(0) = Convert.ToByte(value.Year.ToString("d4").Substring(0, 2))
        dateBytes(1) = Convert.ToByte(value.Year.ToString("d4").Substring(2, 2))
        dateBytes(2) = Convert.ToByte(value.Month)
        dateBytes(3) = Convert.ToByte(value.Day)
        Return EncodeBytes(dateBytes)
    End Function

    Public Shared Function DecodeDate(encoded As String) As DateTime
        ' Each byte was written as exactly three digits, so the text is read in fixed
        ' three-character chunks; trailing characters beyond a multiple of three are dropped, and
        ' a chunk above 255 makes Convert.ToByte throw.
        Dim data(encoded.Length \ 3 - 1) As Byte
        Dim index As Integer = 0
        While index < encoded.Length \ 3
            data(index) = Convert.ToByte(encoded.Substring(index * 3, 3))
            index += 1
        End While
        Dim stream As New MemoryStream
        stream.Write(data, 0, data.Length)
        stream.Position = 0
        Dim cipher As New HardwareIdentifier
        data = cipher.DecryptStream(stream, True)
        ' Rebuilds the year from the two halves with "d2" padding so a low half keeps its zero:
        ' bytes 20 and 5 give "20" + "05" = 2005, not 205.
        Dim result As New DateTime(Convert.ToInt32(data(0).ToString("d2") + data(1).ToString("d2")), data(2), data(3))
        Return result
    End Function
    Public Shared Function BytesToDecimalString(data() As Byte) As String
        Dim result As String = ""
        Dim index As Integer = 0
        While index < data.Length
            result &= data(index).ToString("d3")
            index += 1
        End While
        Return result
    End Function
    Public Shared Function EncodeBytes(data() As Byte) As String
        Dim stream As New MemoryStream
        stream.Write(data, 0, data.Length)
        stream.Position = 0
        Dim cipher As New HardwareIdentifier
        Return BytesToDecimalString(cipher.EncryptStream(stream, True))
    End Function

    Public Shared Function EncryptAndEncodeText(text As String, key As Byte()) As String
        Dim plainBytes(text.Length - 1) As Byte
        Dim index As Integer = 0
        While index < text.Length
            ' Convert.ToByte on a character throws OverflowException above code 255, so text must
            ' stay in that range. Empty text gives an empty array.
            plainBytes(index) = Convert.ToByte(text(index))
            index += 1
        End While
        Dim stream As New MemoryStream
        stream.Write(plainBytes, 0, plainBytes.Length)
        stream.Position = 0
        Dim cipher As New HardwareIdentifier
        Dim data As Byte() = cipher.EncryptStreamWithKey(stream, key, True)
        ' The Base64 text is passed to ComputeSha256Base64 rather than returned, so this output
        ' differs from what EncryptToBase64 gives for the same text and key.
        Return ComputeSha256Base64(Convert.ToBase64String(data))
    End Function
    Public Shared Function EncryptToBase64(text As String, key As Byte()) As String
        Dim plainBytes(text.Length - 1) As Byte
        Dim index As Integer = 0
        While index < text.Length
            plainBytes(index) = Convert.ToByte(text(index))
            index += 1
        End While
        Dim stream As New MemoryStream
        stream.Write(plainBytes, 0, plainBytes.Length)
        stream.Position = 0
        Dim cipher As New HardwareIdentifier
        Dim data As Byte() = cipher.EncryptStreamWithKey(stream, key, True)
        Return Convert.ToBase64String(data)
    End Function

    Public Shared Function DecryptFromBase64(encoded As String, key As Byte()) As String
        Dim cipherBytes As Byte() = Convert.FromBase64String(encoded)
        Dim stream As New MemoryStream
        stream.Write(cipherBytes, 0, cipherBytes.Length)
        stream.Position = 0
        Dim cipher As New HardwareIdentifier
        Dim plainBytes As Byte() = cipher.DecryptStreamWithKey(stream, key, True)
        Dim result As String = ""
        For index As Integer = 0 To plainBytes.Length - 1
            ' ChrW maps each byte to the same code point, mirroring the Convert.ToByte used when
            ' encrypting.
            result &= ChrW(plainBytes(index))
        Next
        Return result
    End Function
    Public Shared Function EncodeCharacters(text As String) As String
        Dim data(text.Length - 1) As Byte
        Dim index As Integer = 0
        While index < text.Length
            data(index) = Convert.ToByte(text(index))
            index += 1
        End While
        Return EncodeBytes(data)
    End Function
    Public Shared Function DecodeTripleText(encoded As String) As String
        Dim data(encoded.Length \ 3 - 1) As Byte
        Dim index As Integer = 0
        While index < encoded.Length \ 3
            data(index) = Convert.ToByte(encoded.Substring(index * 3, 3))
            index += 1
        End While
        Dim stream As New MemoryStream
        stream.Write(data, 0, data.Length)
        stream.Position = 0
        Dim cipher As New HardwareIdentifier
        data = cipher.DecryptStream(stream, True)
        Dim result As String = ""
        index = 0
        While index < data.Length
            result &= Convert.ToChar(data(index))
            index += 1
        End While
        Return result
    End Function
    Private Shared CacheText01 As [String] = ""
    Friend Shared CacheFlag01 As Boolean = False
    Private Shared CacheText02 As [String] = ""
    Friend Shared CacheFlag02 As Boolean = False
    Private Shared CacheText03 As [String] = ""
    Friend Shared CacheFlag03 As Boolean = False
    Private Shared CacheText04 As [String] = ""
    Friend Shared CacheFlag04 As Boolean = False
    Private Shared CacheText05 As [String] = ""
    Friend Shared CacheFlag05 As Boolean = False
    Private Shared CacheText06 As [String] = ""
    Friend Shared CacheFlag06 As Boolean = False
    Private Shared CacheText07 As [String] = ""
    Friend Shared CacheFlag07 As Boolean = False
    Private Shared CacheText08 As [String] = ""
    Friend Shared CacheFlag08 As Boolean = False
    Private Shared CacheText09 As [String] = ""
    Friend Shared CacheFlag09 As Boolean = False
    Private Shared CacheText10 As [String] = ""
    Friend Shared CacheFlag10 As Boolean = False
    Private Shared CacheText11 As [String] = ""
    Friend Shared CacheFlag11 As Boolean = False
    Private Shared CacheText12 As [String] = ""
    Friend Shared CacheFlag12 As Boolean = False
    Private Shared CacheText13 As [String] = ""
    Friend Shared CacheFlag13 As Boolean = False
    Private Shared CacheText14 As [String] = ""
    Friend Shared CacheFlag14 As Boolean = False
    Private Shared CacheText15 As [String] = ""
    Friend Shared CacheFlag15 As Boolean = False

    Partial Friend Class FieldLabels

        Private Shared RequiredPrefix As String

        Private Shared RequiredMiddleSegment As String

        Private Shared AllowedSecondSegments As ArrayList

        Private Shared AllowedFourthSegments As ArrayList

        Friend Shared ActivationKey As String

        Private Shared IsInitialized As Boolean

        Friend Shared IsKeyValid As Boolean

        Friend Shared IsRegistered As Boolean

        Friend Shared IsLicenseExpired As Boolean

        Friend Shared UseHardwareId As Boolean

        ''' <summary>
        ''' Private so the class, which has only shared members, cannot be created.
        ''' </summary>
        Private Sub New()
        End Sub

        Public Shared Function ColorToRgbString(value As Color) As String
            ' Nine digits, three per channel: (255, 0, 16) becomes "255000016".
            Return value.R.ToString("d3") & value.G.ToString("d3") & value.B.ToString("d3")
        End Function
        Public Shared Function RgbStringToColor(text As String) As Color
            ' Reads the channels back at fixed offsets 0, 3 and 6; alpha is always 255, so
            ' transparency is not kept. Text shorter than nine characters throws.
            Return Color.FromArgb(Convert.ToByte(text.Substring(0, 3)), Convert.ToByte(text.Substring(3, 3)), Convert.ToByte(text.Substring(6, 3)))
        End Function

        Public Shared Sub DrawIconAtOrigin(icon As Icon, g As Graphics)
            g.DrawIcon(icon, 0, 0)
        End Sub

        Friend Shared Function ValidateKeyFormat(key As String, checkPrefix As Boolean, checkSecond As Boolean, checkMiddle As Boolean, checkFourth As Boolean) As Boolean
            If key Is Nothing Then
                Return False
            End If
            ' Dashes are removed before Trim, and case is folded, so "abcd-efgh-..." and
            ' "ABCDEFGH..." are judged alike.
            Dim x As String = key.ToUpper().Replace("-", "").Trim()
            ' At least 16 characters keeps every Substring below in range, since the last check
            ' reads positions 12 to 15.
            If x.Length < 16 Then
                Return False
            End If
            ' Called only after the null and length checks, so short keys are rejected without
            ' loading rules. With all four flags False, any non-null key of 16 or more characters
            ' passes.
            LoadKeyRules()
            If checkPrefix AndAlso (x.Substring(0, 4) <> RequiredPrefix) Then
                Return False
            End If
            If checkSecond AndAlso (Not AllowedSecondSegments.Contains(x.Substring(4, 4))) Then
                Return False
            End If
            If checkMiddle AndAlso (x.Substring(8, 4) <> RequiredMiddleSegment) Then
                Return False
            End If
            If checkFourth AndAlso (Not AllowedFourthSegments.Contains(x.Substring(12, 4))) Then
                Return False
            End If

            Return True
        End Function
        Friend Shared Function GetDefaultKey() As String
            ' Twelve characters, fewer than the 16 ValidateKeyFormat requires, so this key never
            ' passes the format check.
            Return "00CCCCCCCCCC"
        End Function


        Friend Shared Function GenerateStandardKey(option1 As Boolean, option2 As Boolean, option3 As Boolean, option4 As Boolean) As String
            Dim keyText As String = BuildStandardFingerprint(option1, option2, option3, option4)
            Dim hashBytes As Byte() = ComputeSha256Bytes(keyText)
            ' Initialize is called before every ComputeKeyBytes in each generator.
            LicenseStore.Initialize()
            Dim storeBytes As Byte() = LicenseStore.ComputeKeyBytes(keyText)
            keyText = ""
            For index As Integer = 0 To storeBytes.Length - 1
                keyText += storeBytes(index).ToString("x2")
            Next
            For index As Integer = 0 To hashBytes.Length - 1
                keyText += hashBytes(index).ToString("x2")
            Next
            ' Only the first 20 hex characters are kept and the store bytes come first, so the
            ' hash bytes reach the key only when the store yields fewer than 10 bytes.
            keyText = keyText.Substring(0, 20)
            ' Groups the 20 characters as four-dash-separated blocks of four, e.g. "1a2b3c4d..."
            ' becomes "1a2b-3c4d-....". The output is lowercase; ValidateKeyFormat uppercases and
            ' strips dashes before comparing, and never looks past the first 16 characters, so the
            ' fifth block is not checked there.
            keyText = keyText.Substring(0, 4) + "-" + keyText.Substring(4, 4) + "-" + keyText.Substring(8, 4) + "-" + keyText.Substring(12, 4) + "-" + keyText.Substring(16, 4)
            Return keyText
        End Function

        Friend Shared Function GenerateAlternateKey(option1 As Boolean, option2 As Boolean, option3 As Boolean, option4 As Boolean) As String
            Dim keyText As String = BuildFingerprintVariant(option1, option2, option3, option4)
            Dim hashBytes As Byte() = ComputeSha256Bytes(keyText)
            LicenseStore.Initialize()
            Dim storeBytes As Byte() = LicenseStore.ComputeKeyBytes(keyText)
            keyText = ""
            For index As Integer = 0 To storeBytes.Length - 1
                keyText += storeBytes(index).ToString("x2")
            Next
            For index As Integer = 0 To hashBytes.Length - 1
                keyText += hashBytes(index).ToString("x2")
            Next
            keyText = keyText.Substring(0, 20)
            keyText = keyText.Substring(0, 4) + "-" + keyText.Substring(4, 4) + "-" + keyText.Substring(8, 4) + "-" + keyText.Substring(12, 4) + "-" + keyText.Substring(16, 4)
            Return keyText
        End Function

        Friend Shared Function GenerateExtendedKey(option1 As Boolean, option2 As Boolean, option3 As Boolean, option4 As Boolean) As String
            Dim keyText As String = BuildExtendedFingerprint(option1, option2, option3, option4)
            Dim hashBytes As Byte() = ComputeSha256Bytes(keyText)
            LicenseStore.Initialize()
            Dim storeBytes As Byte() = LicenseStore.ComputeKeyBytes(keyText)
            keyText = ""
            For index As Integer = 0 To storeBytes.Length - 1
                keyText += storeBytes(index).ToString("x2")
            Next
            For index As Integer = 0 To hashBytes.Length - 1
                keyText += hashBytes(index).ToString("x2")
            Next
            keyText = keyText.Substring(0, 20)
            keyText = keyText.Substring(0, 4) + "-" + keyText.Substring(4, 4) + "-" + keyText.Substring(8, 4) + "-" + keyText.Substring(12, 4) + "-" + keyText.Substring(16, 4)
            Return keyText
        End Function

        Friend Shared Function ComputeBasicKey(option1 As Boolean, option2 As Boolean, option3 As Boolean, option4 As Boolean) As String
            Return BuildBasicKey(option1, option2, option3, option4)
        End Function
        Friend Shared Function ComputeSecureKey(option1 As Boolean, option2 As Boolean, option3 As Boolean, option4 As Boolean) As String
            Return BuildSecureKey(option1, option2, option3, option4)
        End Function
        Friend Shared Function ComputeLegacyKey(option1 As Boolean, option2 As Boolean, option3 As Boolean, option4 As Boolean) As String
            Return BuildLegacyKey(option1, option2, option3, option4)
        End Function
        Friend Shared Function ComputeCompactKey(option1 As Boolean, option2 As Boolean, option3 As Boolean, option4 As Boolean) As String
            Return BuildCompactKey(option1, option2, option3, option4)
        End Function
    End Class
End Class
End Namespace
