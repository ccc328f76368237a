Imports System.Security.Cryptography

Namespace App.Caching
Partial Friend NotInheritable Class HardwareIdentifier

    ''' <summary>
    ''' What MacAddressReader gives when no adapter address can be read: six zero bytes, written
    ''' as two digits each.
    ''' </summary>
    Friend Const DefaultMacAddress As String = "000000000000"

    ''' <summary>
    ''' Like BuildSerialFingerprint, led by the first adapter address FindMacAddress finds.
    ''' </summary>
    Friend Shared Function BuildStandardFingerprint(includeMac As Boolean, includeDeviceSerial As Boolean, includeCompositeId As Boolean, includeUuid As Boolean) As String
        Dim result As String = ""
        If includeMac Then result += FindMacAddress()
        If includeDeviceSerial Then result += GetEnabledDeviceSerial()
        If includeCompositeId Then result += GetCompositeId()
        If includeUuid Then result += GetSystemUuid()
        Return result
    End Function

    ''' <summary>
    ''' The fullest fingerprint: processor, board and device name, the physical adapter's address,
    ''' the device serial (with its fallback) and the system UUID, each as its flag asks.
    ''' </summary>
    Friend Shared Function BuildExtendedFingerprint(includeFullId As Boolean, includePhysicalMac As Boolean, includeDeviceSerial As Boolean, includeUuid As Boolean) As String
        Dim result As String = ""
        If includeFullId Then result += GetFullHardwareId()
        If includePhysicalMac Then result += FindPhysicalMacAddress()
        If includeDeviceSerial Then result += GetDeviceSerialWithFallback()
        If includeUuid Then result += GetSystemUuid()
        Return result
    End Function

    ' The four keys below are SHA-256 digests of a fingerprint, written like the keys FieldLabels
    ' generates: lowercase hex in dash-separated blocks of four.

    Friend Shared Function BuildBasicKey(option1 As Boolean, option2 As Boolean, option3 As Boolean, option4 As Boolean) As String
        Return FormatKey(BuildSerialFingerprint(option1, option2, option3, option4), False, 5)
    End Function

    ''' <summary>
    ''' The serial fingerprint again, hashed with its bytes reversed, so it differs from the basic key.
    ''' </summary>
    Friend Shared Function BuildSecureKey(option1 As Boolean, option2 As Boolean, option3 As Boolean, option4 As Boolean) As String
        Return FormatKey(BuildSerialFingerprint(option1, option2, option3, option4), True, 5)
    End Function

    Friend Shared Function BuildLegacyKey(option1 As Boolean, option2 As Boolean, option3 As Boolean, option4 As Boolean) As String
        Return FormatKey(BuildFingerprintVariant(option1, option2, option3, option4), False, 5)
    End Function

    ''' <summary>
    ''' Four blocks instead of five: the 16 characters ValidateKeyFormat reads.
    ''' </summary>
    Friend Shared Function BuildCompactKey(option1 As Boolean, option2 As Boolean, option3 As Boolean, option4 As Boolean) As String
        Return FormatKey(BuildStandardFingerprint(option1, option2, option3, option4), False, 4)
    End Function

    ''' <summary>
    ''' Each block is two digest bytes. Empty text, a machine whose hardware could not be read or
    ''' no part asked for, gives an empty key, which a licence's non-empty serial never equals.
    ''' </summary>
    Private Shared Function FormatKey(text As String, reversed As Boolean, blocks As Integer) As String
        If text.Length = 0 Then Return ""
        Dim hashBytes As Byte()
        If reversed Then
            hashBytes = ComputeReversedSha256(text)
        Else
            hashBytes = ComputeSha256Bytes(text)
        End If
        Dim keyText As String = ""
        For index As Integer = 0 To blocks * 2 - 1
            If index > 0 AndAlso index Mod 2 = 0 Then keyText += "-"
            keyText += hashBytes(index).ToString("x2")
        Next
        Return keyText
    End Function

    Partial Friend Class FieldLabels

        ''' <summary>
        ''' This machine's own key, from its processor, board and device name. Worked out once per
        ''' process.
        ''' </summary>
        Friend Shared Function GetBaseKey() As String
            If Not CacheFlag01 Then
                CacheText01 = FormatKey(GetFullHardwareId(), False, 5)
                CacheFlag01 = True
            End If
            Return CacheText01
        End Function

        ''' <summary>
        ''' The product's key rules ship with no build of this code, so the rules load empty: a
        ''' format check that asks for any of them refuses every key.
        ''' </summary>
        Private Shared Sub LoadKeyRules()
            If IsInitialized Then Exit Sub
            RequiredPrefix = ""
            RequiredMiddleSegment = ""
            AllowedSecondSegments = New ArrayList()
            AllowedFourthSegments = New ArrayList()
            IsInitialized = True
        End Sub
    End Class

    ''' <summary>
    ''' Holds the hash the key generators in FieldLabels run their fingerprint text through.
    ''' </summary>
    Friend NotInheritable Class LicenseStore

        Private Shared _algorithm As HashAlgorithm

        Private Sub New()
        End Sub

        Friend Shared Sub Initialize()
            If _algorithm Is Nothing Then _algorithm = SHA1.Create()
        End Sub

        ''' <summary>
        ''' The SHA-1 digest, 20 bytes, of the text's UTF-16 bytes. Initialize must run first.
        ''' </summary>
        Friend Shared Function ComputeKeyBytes(text As String) As Byte()
            Return _algorithm.ComputeHash(System.Text.Encoding.Unicode.GetBytes(text))
        End Function

        ''' <summary>
        ''' Releases the hash; the next Initialize makes a new one.
        ''' </summary>
        Friend Shared Sub Reset()
            If _algorithm IsNot Nothing Then _algorithm.Clear()
            _algorithm = Nothing
        End Sub
    End Class

End Class
End Namespace
