Imports System.Collections.ObjectModel
Imports System.Security.Cryptography

Namespace App.Caching
Partial Friend NotInheritable Class HardwareIdentifier

    Partial Friend NotInheritable Class ActivationState
        Private _keys As List(Of RsaCipher)
        Private _pages As KeyPages

        ''' <summary>
        ''' The keys a licence's signature is checked against: this state's own cipher, taken when
        ''' Keys is first read. Once cleared, nothing is left that can verify a signature.
        ''' </summary>
        Friend ReadOnly Property Keys() As List(Of RsaCipher)
            Get
                If _keys Is Nothing Then
                    _keys = New List(Of RsaCipher)()
                    If _rsaCipher IsNot Nothing Then _keys.Add(_rsaCipher)
                End If
                Return _keys
            End Get
        End Property

        ''' <summary>
        ''' The buffers that have held this state's key, the current one included. Clearing them
        ''' zeroes each buffer, so a discarded licence leaves no key behind in memory.
        ''' </summary>
        Friend Function GetPages() As KeyPages
            If _pages Is Nothing Then _pages = New KeyPages()
            If Not _pages.Contains(_keyBytes) Then _pages.Add(_keyBytes)
            Return _pages
        End Function

        ''' <summary>
        ''' The key, compared byte by byte between a licence and the expected settings.
        ''' </summary>
        Friend Function GetKeyBytes() As Byte()
            Return _keyBytes
        End Function

        ''' <summary>
        ''' A copy of the key, for storing or writing out.
        ''' </summary>
        Friend Function GetBytes() As Byte()
            Return CType(_keyBytes.Clone(), Byte())
        End Function

        ''' <summary>
        ''' The key in the "base64key|xmlkey" form that SetKey and LoadKey read back.
        ''' </summary>
        Friend Function GetKeyData() As String
            Return Convert.ToBase64String(_keyBytes) & "|" & _keyXml
        End Function

        ''' <summary>
        ''' The SHA-256 digest of the key, 32 bytes.
        ''' </summary>
        Friend Function ComputeDigest() As Byte()
            Using hash As SHA256 = SHA256.Create()
                Return hash.ComputeHash(_keyBytes)
            End Using
        End Function

        Friend Function GetCipher() As RsaCipher
            Return _rsaCipher
        End Function

        Private Sub SetKeyBytes(ByVal keyBytes As Byte())
            _keyBytes = keyBytes
        End Sub

        ''' <summary>
        ''' True when one of the keys verifies signature as its signature of data. No keys, no
        ''' data or no signature give False, and so does a key that throws.
        ''' </summary>
        Friend Shared Function Verify(ByVal keys As List(Of RsaCipher), ByVal data As Byte(), ByVal signature As Byte()) As Boolean
            If keys Is Nothing OrElse data Is Nothing OrElse signature Is Nothing OrElse signature.Length = 0 Then Return False
            For Each key As RsaCipher In keys
                Try
                    If key.VerifyData(data, signature) Then Return True
                Catch
                End Try
            Next
            Return False
        End Function
    End Class

    ''' <summary>
    ''' Buffers of key material; Clear zeroes each one before letting it go.
    ''' </summary>
    Friend NotInheritable Class KeyPages
        Inherits Collection(Of Byte())

        Protected Overrides Sub ClearItems()
            For Each page As Byte() In Me
                If page IsNot Nothing Then Array.Clear(page, 0, page.Length)
            Next
            MyBase.ClearItems()
        End Sub
    End Class

    ''' <summary>
    ''' An RSA key for licence signatures. The framework's RSACryptoServiceProvider does the work;
    ''' a new one makes its own random key pair when first used.
    ''' </summary>
    Friend NotInheritable Class RsaCipher
        Private ReadOnly _provider As New RSACryptoServiceProvider()

        Friend Sub FromXmlString(ByVal xmlString As String)
            _provider.FromXmlString(xmlString)
        End Sub

        ''' <summary>
        ''' Throws when includePrivateParameters is True and the key has only its public part.
        ''' </summary>
        Friend Function ToXmlString(ByVal includePrivateParameters As Boolean) As String
            Return _provider.ToXmlString(includePrivateParameters)
        End Function

        ''' <summary>
        ''' True when signature is this key's RSA signature of data's SHA-256 digest.
        ''' </summary>
        Friend Function VerifyData(ByVal data As Byte(), ByVal signature As Byte()) As Boolean
            Return _provider.VerifyData(data, "SHA256", signature)
        End Function
    End Class

End Class
End Namespace
