' Copies registry data into the current-user hive and round-trips a key's values through encrypted
' text using App.Caching.HardwareIdentifier. ExportKeyToCurrentUser copies a whole key tree
' through the recursive CopyKeyTree. SaveValuesAsText flattens a key's name/value pairs into one
' pipe-separated string before encrypting it. RestoreValuesFromText decrypts that string and
' writes the pairs back under a current-user subkey. GetLicense, the LicenseProvider entry point,
' passes an empty byte array to IKFmUmwEqa and returns its result.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Management
Imports System.Security.Cryptography
Imports System.Threading
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Namespace Licensing
Partial Friend Class FileLicenseProvider
    Inherits LicenseProvider

    Friend Shared CurrentMode As App.Caching.HardwareIdentifier.CacheSettings
    Private _keepAliveTimer As System.Threading.Timer
    Private _expiryCheckTimer As System.Threading.Timer
    Private _licenseType As Type
    Private Shared _leftDays As Integer
    Private Shared _cachedState As ProbeState

    Friend Declare Auto Function TerminateProcess Lib "Kernel32.dll" (ByVal processHandle As IntPtr, ByVal exitCode As Integer) As Boolean
    Friend Declare Function GetCurrentProcess Lib "Kernel32.dll" () As IntPtr

    Private Function ExportKeyToCurrentUser(ByVal fatherkey As Microsoft.Win32.RegistryKey, ByVal strSoftware As String) As Boolean
        Dim k As Microsoft.Win32.RegistryKey = Registry.CurrentUser.CreateSubKey(strSoftware)
        ' Values already present in the target subkey under the same names are overwritten by the
        ' source values.
        CopyKeyTree(fatherkey, k)
        k.Close()
        Return True
    End Function

    ''' <summary>
    ''' Works depth-first: it copies all of src's values, then creates each subkey under des and
    ''' fills it by recursing.
    ''' </summary>
    Private Sub CopyKeyTree(ByVal src As Microsoft.Win32.RegistryKey, ByVal des As Microsoft.Win32.RegistryKey)
        Dim v As Object
        For Each s As String In src.GetValueNames
            v = src.GetValue(s)
            des.SetValue(s, v)
        Next

        Dim c As Microsoft.Win32.RegistryKey, d As Microsoft.Win32.RegistryKey
        For Each a As String In src.GetSubKeyNames
            c = src.OpenSubKey(a, False)
            d = des.CreateSubKey(a)
            CopyKeyTree(c, d)
        Next

    End Sub

    Private Sub SaveValuesAsText(ByVal fatherkey As Microsoft.Win32.RegistryKey, ByVal strSoftware As String)
        Dim gVersion As String = ""
        Dim sValue As String

        For Each s As String In fatherkey.GetValueNames
            ' ToString turns every value kind into text, so the flattened form keeps no registry
            ' value types.
            sValue = fatherkey.GetValue(s).ToString
            If gVersion.Length > 0 Then
                gVersion &= "|"
            End If
            ' Values A=1 and B=2 produce "A|1|B|2", the layout that RestoreValuesFromText splits
            ' back into pairs.
            gVersion = gVersion & s & "|" & sValue
        Next

        Dim RSAKey2 As New App.Caching.HardwareIdentifier
        RSAKey2.SaveEncryptedText(gVersion, strSoftware)
    End Sub

    Private Sub RestoreValuesFromText(ByVal strValues As String, ByVal strSoftware As String)
        Dim RSAKey As New App.Caching.HardwareIdentifier
        Dim sValue As String = RSAKey.LoadDecryptedText(strValues)
        Dim sValues() As String = sValue.Split("|"c)
        Dim key As Microsoft.Win32.RegistryKey = Registry.CurrentUser.CreateSubKey(strSoftware)
        Dim i As Integer
        ' Integer division drops a trailing unpaired element, so five parts yield two pairs from
        ' indices 0 to 3. Every value is written back as a string.
        For i = 0 To sValues.Length \ 2 - 1
            key.SetValue(sValues(i * 2), sValues(i * 2 + 1))
        Next
        key.Close()
    End Sub

    Public Overrides Function GetLicense(ByVal context As LicenseContext, ByVal type As Type, ByVal instance As Object, ByVal allowExceptions As Boolean) As License
        Return IKFmUmwEqa(New Byte() {})
    End Function


End Class
End Namespace
