Imports System.Management
Imports System.Security.Cryptography

Namespace App.Caching
    Partial Friend NotInheritable Class HardwareIdentifier

        ''' <summary>
        ''' These strings supply the AES key and IV bytes for every method that takes a bEncryption
        ''' flag. Each character becomes one byte, so every character must be at most 255, and the
        ''' lengths must come out as a valid AES key size (16, 24 or 32) and 16 for an IV. Otherwise
        ''' the conversion or CreateEncryptor/CreateDecryptor throws and the caller gets the
        ''' fallback result.
        ''' </summary>
        Private PrimaryKey As String = ""
        Private SecondaryKey As String = ""
        ''' <summary>
        ''' The IV fields are also read by the methods that take their key from the caller, so
        ''' changing an IV breaks those methods as well as the flag-driven ones.
        ''' </summary>
        Private PrimaryIv As String = ""
        Private SecondaryIv As String = ""

        Friend Sub NormalizeLicenseKey()
            Dim licenseKey As String = ""
            If licenseKey.Length = 12 Then
                licenseKey += ""
            End If
        End Sub

        ''' <summary>
        ''' All key and IV material is set here at construction. Changing any of these values
        ''' changes every ciphertext produced afterwards, and data encrypted with the old values
        ''' will then fail to decrypt.
        ''' </summary>
        Public Sub New()
            PrimaryKey = "PRIMARY_KEY_PLACEHOLDER"
            PrimaryIv = "PRIMARY_IV_PLACEHOLDER"
            SecondaryKey = "SECONDARY_KEY_PLACEHOLDER"
            SecondaryIv = "SECONDARY_IV_PLACEHOLDER"
        End Sub

        ''' <summary>
        ''' Reads the whole file into memory and encrypts it with the key pair chosen by
        ''' bEncryption. An empty file gives a zero-length buffer, which still encrypts to a single
        ''' 16-byte padding block.
        ''' </summary>
        Public Function EncryptFileToBytes(filePath As String, bEncryption As Boolean) As Byte()
            ' FileShare.Read lets other readers open the file at the same time but keeps writers
            ' out while it is being read.
            Dim originalFS As New System.IO.FileStream(filePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            ' The upper bound Length - 1 sizes the array to exactly Length bytes, so a 0-byte file
            ' yields an empty array rather than an error.
            Dim originalByte(originalFS.Length - 1) As Byte
            originalFS.Read(originalByte, 0, originalByte.Length)

            '读入内存
            Dim ms As New System.IO.MemoryStream
            ms.Write(originalByte, 0, originalByte.Length)
            originalFS.Close()

            ' The memory stream's position is left at its end, which does not matter because
            ' EncryptStream copies the contents with ToArray, and ToArray ignores Position.
            Return EncryptStream(ms, bEncryption)
        End Function

        ''' <summary>
        ''' Converts the text to UTF-16LE bytes, encrypts them with the secondary key pair (flag
        ''' True) and writes the result. LoadDecryptedText also passes True, so the two methods form
        ''' a matched pair. For example, "Hi" becomes 4 bytes, which pad out to 16 bytes of
        ''' ciphertext.
        ''' </summary>
        Public Sub SaveEncryptedText(str As String, filePath As String)
            Dim aby As Byte() = System.Text.Encoding.Unicode.GetBytes(str)
            Dim ms As New System.IO.MemoryStream
            ms.Write(aby, 0, aby.Length)

            ' If encryption fails, this holds the one-byte fallback array, and that single byte is
            ' what gets written to the file.
            Dim aaa As Byte() = EncryptStream(ms, True)

            Dim newPath As String = System.IO.Path.GetDirectoryName(filePath)
            ' GetDirectoryName returns an empty string for a bare file name such as "cache.bin".
            ' The check skips CreateDirectory in that case, and for an existing folder
            ' CreateDirectory does nothing.
            If newPath <> "" Then System.IO.Directory.CreateDirectory(newPath)

            ' FileMode.Create truncates an existing file, so any earlier contents are replaced
            ' rather than appended to.
            Dim fs2 As New System.IO.FileStream(filePath, IO.FileMode.Create, IO.FileAccess.ReadWrite)
            fs2.Write(aaa, 0, aaa.Length)
            fs2.Close()

        End Sub

        ''' <summary>
        ''' Reverses SaveEncryptedText: it reads the file, decrypts with the secondary pair and
        ''' decodes the result as UTF-16LE.
        ''' </summary>
        Public Function LoadDecryptedText(filePath As String) As String

            Dim originalFS As New System.IO.FileStream(filePath, IO.FileMode.Open, IO.FileAccess.Read)
            Dim originalByte(originalFS.Length - 1) As Byte
            originalFS.Read(originalByte, 0, originalByte.Length)
            originalFS.Close()

            '读入内存
            Dim ms As New System.IO.MemoryStream
            ms.Write(originalByte, 0, originalByte.Length)
            ' The flag must be True to match SaveEncryptedText. Passing False would select the
            ' primary pair, and decryption would then normally fail with the one-byte fallback.
            Dim aaa As Byte() = DecryptStream(ms, True)

            ' The text is decoded with the same Unicode (UTF-16LE) encoding used when saving, so
            ' each pair of decrypted bytes becomes one character.
            Dim v_str As String = System.Text.Encoding.Unicode.GetString(aaa, 0, aaa.Length)

            Return v_str
        End Function

        ''' <summary>
        ''' Encrypts the file with a caller-supplied key and the primary IV by going through
        ''' EncryptBytesWithKey. DecryptStreamToBytes, called with the same key, reverses it.
        ''' </summary>
        Public Function EncryptFileWithKey(filePath As String, key As Byte()) As Byte()
            Dim originalFS As New System.IO.FileStream(filePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            Dim originalByte(originalFS.Length - 1) As Byte
            originalFS.Read(originalByte, 0, originalByte.Length)
            originalFS.Close()

            Return EncryptBytesWithKey(originalByte, key)
        End Function

        ''' <summary>
        ''' Encrypts the stream's full contents with AES-CBC using the key/IV pair selected by
        ''' bEncryption. The default PKCS7 padding always adds bytes: 10 input bytes give 16 output
        ''' bytes, and 16 give 32. Any exception returns New Byte(0) {}, which is a one-element
        ''' array holding 0, not an empty array.
        ''' </summary>
        Public Function EncryptStream(ByVal inputStream As System.IO.MemoryStream, bEncryption As Boolean) As Byte()
            Try
                Dim codeKey = Me.PrimaryKey
                Dim codeIV = Me.PrimaryIv
                ' True selects the secondary key and IV, and False the primary ones. Decryption
                ' must use the same flag value that was used to encrypt.
                If bEncryption Then
                    codeKey = Me.SecondaryKey
                    codeIV = Me.SecondaryIv
                End If

                ' Builds the key one byte per character. A 16-character string gives a 128-bit key
                ' and a 32-character string a 256-bit key.
                Dim key(codeKey.Length - 1) As Byte
                For i As Integer = 0 To codeKey.Length - 1
                    key(i) = Convert.ToByte(codeKey.Chars(i))
                Next
                Dim iv(codeIV.Length - 1) As Byte
                For i As Integer = 0 To codeIV.Length - 1
                    iv(i) = Convert.ToByte(codeIV.Chars(i))
                Next

                Dim ji_AES = Aes.Create()
                ' Only the mode is set, so padding stays at the AES default of PKCS7, which the
                ' decrypting methods rely on when they strip padding.
                ji_AES.Mode = CipherMode.CBC
                Dim ji_transform As ICryptoTransform = ji_AES.CreateEncryptor(key, iv)
                Dim ms As New System.IO.MemoryStream
                Dim cryptostream As New CryptoStream(ms, ji_transform, CryptoStreamMode.Write)
                ' ToArray copies the whole buffer whatever the stream's Position, so callers do
                ' not need to rewind the stream after writing into it.
                Dim buffer As Byte() = inputStream.ToArray
                cryptostream.Write(buffer, 0, buffer.Length)
                ' FlushFinalBlock pads and writes the last block. Without it, the final partial
                ' block would never reach ms and the output would be too short to decrypt.
                cryptostream.FlushFinalBlock()
                ' The ciphertext is taken from ms before the streams are closed.
                Dim buf As Byte() = ms.ToArray
                ms.Close()
                cryptostream.Close()
                Return buf
            Catch
            End Try
            Return New Byte(0) {}
        End Function

        ''' <summary>
        ''' Both the IV and the key come from the caller, and no fields are used. The parameter
        ''' order is iv then key, the reverse of CreateEncryptor(key, iv), so callers must not swap
        ''' them.
        ''' </summary>
        Public Function EncryptBytesWithKeyAndIv(data As Byte(), iv As Byte(), key As Byte()) As Byte()
            Try
                Dim ivBytes() As Byte = iv
                Dim keyBytes() As Byte = key

                Dim ji_AES = Aes.Create()
                ji_AES.Mode = CipherMode.CBC
                Dim ji_transform As ICryptoTransform = ji_AES.CreateEncryptor(keyBytes, ivBytes)
                Dim ms As New System.IO.MemoryStream
                Dim cryptostream As New CryptoStream(ms, ji_transform, CryptoStreamMode.Write)
                Dim buffer = data
                cryptostream.Write(buffer, 0, buffer.Length)
                cryptostream.FlushFinalBlock()
                Dim buf As Byte() = ms.ToArray
                ms.Close()
                cryptostream.Close()
                Return buf
            Catch
            End Try
            Return New Byte(0) {}
        End Function

        ''' <summary>
        ''' Does the same work as EncryptStream but takes the array directly. Because encryption
        ''' with a fixed key and IV is deterministic, EncryptBytes(x, f) returns the same bytes as
        ''' EncryptStream on a stream holding x with the same f.
        ''' </summary>
        Public Function EncryptBytes(data As Byte(), bEncryption As Boolean) As Byte()
            Try
                Dim codeKey = Me.PrimaryKey
                Dim codeIV = Me.PrimaryIv
                If bEncryption Then
                    codeKey = Me.SecondaryKey
                    codeIV = Me.SecondaryIv
                End If

                Dim key(codeKey.Length - 1) As Byte
                For i As Integer = 0 To codeKey.Length - 1
                    key(i) = Convert.ToByte(codeKey.Chars(i))
                Next
                Dim iv(codeIV.Length - 1) As Byte
                For i As Integer = 0 To codeIV.Length - 1
                    iv(i) = Convert.ToByte(codeIV.Chars(i))
                Next

                Dim ji_AES = Aes.Create()
                ji_AES.Mode = CipherMode.CBC
                Dim ji_transform As ICryptoTransform = ji_AES.CreateEncryptor(key, iv)
                Dim ms As New System.IO.MemoryStream
                Dim cryptostream As New CryptoStream(ms, ji_transform, CryptoStreamMode.Write)
                Dim buffer = data
                cryptostream.Write(buffer, 0, buffer.Length)
                cryptostream.FlushFinalBlock()
                Dim buf As Byte() = ms.ToArray
                ms.Close()
                cryptostream.Close()
                Return buf
            Catch
            End Try
            Return New Byte(0) {}
        End Function

        ''' <summary>
        ''' Uses the caller's key with the IV chosen by bEncryption. Output can only be reversed by
        ''' DecryptStreamWithKey with the same key and the same flag.
        ''' </summary>
        Public Function EncryptStreamWithKey(inputStream As System.IO.MemoryStream, keyBytes As Byte(), bEncryption As Boolean) As Byte()
            Try
                Dim codeIV = Me.PrimaryIv
                If bEncryption Then
                    codeIV = Me.SecondaryIv
                End If
                ' The key bytes are used unchanged, so their length must be 16, 24 or 32; any
                ' other length throws inside the Try and yields the fallback array.
                Dim key() As Byte = keyBytes
                Dim iv(codeIV.Length - 1) As Byte
                For i As Integer = 0 To codeIV.Length - 1
                    iv(i) = Convert.ToByte(codeIV.Chars(i))
                Next

                Dim ji_AES = Aes.Create()
                ji_AES.Mode = CipherMode.CBC
                Dim ji_transform As ICryptoTransform = ji_AES.CreateEncryptor(key, iv)
                Dim ms As New System.IO.MemoryStream
                Dim cryptostream As New CryptoStream(ms, ji_transform, CryptoStreamMode.Write)
                Dim buffer As Byte() = inputStream.ToArray
                cryptostream.Write(buffer, 0, buffer.Length)
                cryptostream.FlushFinalBlock()
                Dim buf As Byte() = ms.ToArray
                ms.Close()
                cryptostream.Close()
                Return buf
            Catch
            End Try
            Return New Byte(0) {}
        End Function

        ''' <summary>
        ''' Mirrors EncryptFileToBytes: it loads the whole file and decrypts it with the key pair
        ''' chosen by bEncryption, which must match the flag used when encrypting.
        ''' </summary>
        Public Function DecryptFileToBytes(ByVal filePath As String, bEncryption As Boolean) As Byte()

            Dim originalFS As New System.IO.FileStream(filePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            Dim originalByte(originalFS.Length - 1) As Byte
            originalFS.Read(originalByte, 0, originalByte.Length)

            Dim ms As New System.IO.MemoryStream
            ms.Write(originalByte, 0, originalByte.Length)
            originalFS.Close()

            Return DecryptStream(ms, bEncryption)
        End Function

        ''' <summary>
        ''' A decryptor in write mode takes ciphertext in and collects plaintext in ms. The input
        ''' length must be a multiple of 16, or FlushFinalBlock throws and the fallback array is
        ''' returned. A wrong key or flag usually fails the padding check in the same way.
        ''' </summary>
        Public Function DecryptStream(ByVal inputStream As System.IO.MemoryStream, bEncryption As Boolean) As Byte()
            Try
                Dim codeKey = Me.PrimaryKey
                Dim codeIV = Me.PrimaryIv
                If bEncryption Then
                    codeKey = Me.SecondaryKey
                    codeIV = Me.SecondaryIv
                End If

                Dim key(codeKey.Length - 1) As Byte
                For i As Integer = 0 To codeKey.Length - 1
                    key(i) = Convert.ToByte(codeKey.Chars(i))
                Next
                Dim iv(codeIV.Length - 1) As Byte
                For i As Integer = 0 To codeIV.Length - 1
                    iv(i) = Convert.ToByte(codeIV.Chars(i))
                Next

                Dim ji_AES = Aes.Create()
                ji_AES.Mode = CipherMode.CBC
                Dim ji_transform As ICryptoTransform = ji_AES.CreateDecryptor(key, iv)
                Dim ms As New System.IO.MemoryStream
                Dim cryptostream As New CryptoStream(ms, ji_transform, CryptoStreamMode.Write)
                Dim buffer As Byte() = inputStream.ToArray
                cryptostream.Write(buffer, 0, buffer.Length)
                ' This call validates and removes the PKCS7 padding. When the padding check
                ' happens to pass with the wrong key, the returned bytes are meaningless rather
                ' than an error.
                cryptostream.FlushFinalBlock()
                Dim buf As Byte() = ms.ToArray
                ms.Close()
                cryptostream.Close()
                Return buf

            Catch
            End Try
            Return New Byte(0) {}
        End Function

        ''' <summary>
        ''' Reverses EncryptStreamWithKey. The key comes from the caller and the IV from the field
        ''' chosen by bEncryption.
        ''' </summary>
        Public Function DecryptStreamWithKey(inputStream As System.IO.MemoryStream, keyBytes As Byte(), bEncryption As Boolean) As Byte()
            Try

                Dim codeIV = Me.PrimaryIv

                If bEncryption Then
                    codeIV = Me.SecondaryIv
                End If

                Dim key() As Byte = keyBytes
                Dim iv(codeIV.Length - 1) As Byte
                For i As Integer = 0 To codeIV.Length - 1
                    iv(i) = Convert.ToByte(codeIV.Chars(i))
                Next

                Dim ji_AES = Aes.Create()
                ji_AES.Mode = CipherMode.CBC
                Dim ji_transform As ICryptoTransform = ji_AES.CreateDecryptor(key, iv)
                Dim ms As New System.IO.MemoryStream
                Dim cryptostream As New CryptoStream(ms, ji_transform, CryptoStreamMode.Write)
                Dim buffer As Byte() = inputStream.ToArray
                cryptostream.Write(buffer, 0, buffer.Length)
                cryptostream.FlushFinalBlock()
                Dim buf As Byte() = ms.ToArray
                ms.Close()
                cryptostream.Close()
                Return buf

            Catch
            End Try
            Return New Byte(0) {}
        End Function

        ''' <summary>
        ''' Always uses the primary IV and has no flag, so its output pairs only with
        ''' DecryptStreamToBytes given the same key.
        ''' </summary>
        Public Function EncryptBytesWithKey(data As Byte(), keyBytes As Byte()) As Byte()
            Try
                Dim codeIV = Me.PrimaryIv

                Dim iv(codeIV.Length - 1) As Byte
                For i As Integer = 0 To codeIV.Length - 1
                    iv(i) = Convert.ToByte(codeIV.Chars(i))
                Next

                Dim ji_AES = Aes.Create()
                ji_AES.Mode = CipherMode.CBC
                Dim ji_transform As ICryptoTransform = ji_AES.CreateEncryptor(keyBytes, iv)
                Dim ms As New System.IO.MemoryStream
                Dim cryptostream As New CryptoStream(ms, ji_transform, CryptoStreamMode.Write)
                Dim buffer = data
                cryptostream.Write(buffer, 0, buffer.Length)
                cryptostream.FlushFinalBlock()
                Dim buf As Byte() = ms.ToArray
                ms.Close()
                cryptostream.Close()
                Return buf

            Catch
            End Try
            Return New Byte(0) {}
        End Function

        ''' <summary>
        ''' Reverses EncryptBytesWithKey and EncryptFileWithKey: it decrypts with the caller's key
        ''' and the primary IV.
        ''' </summary>
        Public Function DecryptStreamToBytes(inputStream As System.IO.MemoryStream, keyBytes As Byte()) As Byte()
            Try

                Dim codeIV = Me.PrimaryIv

                Dim iv(codeIV.Length - 1) As Byte
                For i As Integer = 0 To codeIV.Length - 1
                    iv(i) = Convert.ToByte(codeIV.Chars(i))
                Next

                Dim ji_AES = Aes.Create()
                ji_AES.Mode = CipherMode.CBC
                Dim ji_transform As ICryptoTransform = ji_AES.CreateDecryptor(keyBytes, iv)
                Dim ms As New System.IO.MemoryStream
                Dim cryptostream As New CryptoStream(ms, ji_transform, CryptoStreamMode.Write)
                Dim buffer As Byte() = inputStream.ToArray
                cryptostream.Write(buffer, 0, buffer.Length)
                cryptostream.FlushFinalBlock()
                Dim buf As Byte() = ms.ToArray
                ms.Close()
                cryptostream.Close()
                Return buf

            Catch
            End Try
            Return New Byte(0) {}
        End Function

        ''' <summary>
        ''' Decrypts like DecryptStream but returns a new MemoryStream. On any failure it returns
        ''' Nothing instead of the one-byte array, so callers must test for Nothing.
        ''' </summary>
        Public Function DecryptToStream(inputStream As System.IO.MemoryStream, bEncryption As Boolean) As System.IO.MemoryStream
            Try
                Dim codeKey = Me.PrimaryKey
                Dim codeIV = Me.PrimaryIv
                If bEncryption Then
                    codeKey = Me.SecondaryKey
                    codeIV = Me.SecondaryIv
                End If

                Dim key(codeKey.Length - 1) As Byte
                For i As Integer = 0 To codeKey.Length - 1
                    key(i) = Convert.ToByte(codeKey.Chars(i))
                Next
                Dim iv(codeIV.Length - 1) As Byte
                For i As Integer = 0 To codeIV.Length - 1
                    iv(i) = Convert.ToByte(codeIV.Chars(i))
                Next

                Dim ji_AES = Aes.Create()
                ji_AES.Mode = CipherMode.CBC
                Dim ji_transform As ICryptoTransform = ji_AES.CreateDecryptor(key, iv)
                Dim ms As New System.IO.MemoryStream
                Dim cryptostream As New CryptoStream(ms, ji_transform, CryptoStreamMode.Write)
                Dim buffer As Byte() = inputStream.ToArray
                cryptostream.Write(buffer, 0, buffer.Length)
                cryptostream.FlushFinalBlock()

                ' MemoryStream.ToArray still works after Close, which is why the return statement
                ' can read ms after it has been closed here.
                ms.Close()
                cryptostream.Close()
                ' The new stream wraps the plaintext with Position at 0, so it is ready to be read
                ' from the start.
                Return New System.IO.MemoryStream(ms.ToArray)

            Catch
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Collects three hardware entries in order: system product, base board, then disk. It adds
        ''' each to the profile and serializes the profile through a StreamWriter into memory. Each
        ''' WMI class contributes at most its first instance.
        ''' </summary>
        Public Function CollectHardwareReport() As Byte()
            Dim profile = New HardwareIdentifier.CacheStatistics

            'Get system product data
            Dim mgtClass As New System.Management.ManagementClass("Win32_ComputerSystemProduct")
            ' If the class has no instances, the loop body never runs and no product entry is
            ' added.
            Dim moc As ManagementObjectCollection = mgtClass.GetInstances()
            Dim maxi As HardwareEntry

            For Each mo As ManagementObject In moc
                maxi = New HardwareEntry("y01")

                ' A missing (Nothing) property value is stored as an empty string, so every
                ' product entry carries all three of Version, Vendor and UUID.
                If mo.Properties("Version").Value IsNot Nothing Then
                    maxi.SetValue("Version", mo.Properties("Version").Value.ToString(), "")
                Else
                    maxi.SetValue("Version", "", "")
                End If

                If mo.Properties("Vendor").Value IsNot Nothing Then
                    maxi.SetValue("Vendor", mo.Properties("Vendor").Value.ToString(), "")
                Else
                    maxi.SetValue("Vendor", "", "")
                End If
                If mo.Properties("UUID").Value IsNot Nothing Then
                    maxi.SetValue("UUID", mo.Properties("UUID").Value.ToString(), "")
                Else
                    maxi.SetValue("UUID", "", "")
                End If
                profile.GetEntries().Add(maxi)

                ' Only the first instance is used, so machines with several instances still
                ' produce a single entry.
                Exit For
            Next

            'Get system Board data
            mgtClass = New System.Management.ManagementClass("Win32_BaseBoard")
            moc = mgtClass.GetInstances()
            Dim maxiBoard As HardwareEntry
            For Each mo As ManagementObject In moc

                maxiBoard = New HardwareEntry("y03")
                If mo.Properties("Version").Value IsNot Nothing Then
                    maxiBoard.SetValue("Version", mo.Properties("Version").Value.ToString(), "")
                Else
                    maxiBoard.SetValue("Version", "", "")
                End If
                profile.GetEntries().Add(maxiBoard)

                Exit For

            Next

            'Get disk data
            Dim maxiCase As HardwareEntry
            ' The disk entry comes from the Win32_PhysicalMedia query. The Win32_DiskDrive
            ' fallback in the Catch runs only if the query or its enumeration throws, not when
            ' single properties are missing.
            Try
                Dim os1 As ManagementObjectCollection
                os1 = New ManagementObjectSearcher("select * from win32_physicalmedia").Get()

                Dim txtSerialNumberPM As String = ""
                Dim PMtxtManufacturer As String = ""
                Dim PMtxtProductID As String = ""
                For Each disc In os1.OfType(Of ManagementObject)()
                    ' Each property read is wrapped separately. A missing value makes ToString
                    ' throw, and the variable then keeps its earlier value instead of aborting the
                    ' loop.
                    Try
                        txtSerialNumberPM = disc("SerialNumber").ToString
                    Catch ex As Exception
                    End Try

                    Try
                        PMtxtManufacturer = disc("Manufacturer").ToString
                    Catch ex As Exception
                    End Try

                    ' Both branches exit the loop, so only the first physical media object is ever
                    ' examined.
                    Try
                        PMtxtProductID = disc("Version").ToString
                        Exit For
                    Catch ex As Exception
                        Exit For
                    End Try

                Next

                ' The entry is added even when the query returns no objects. In that case it holds
                ' the variables' initial values.
                maxiCase = New HardwareEntry("y02")
                If PMtxtProductID IsNot Nothing Then
                    maxiCase.SetValue("Version", PMtxtProductID, "")
                Else
                    maxiCase.SetValue("Version", "", "")
                End If
                If PMtxtManufacturer IsNot Nothing Then
                    maxiCase.SetValue("Manufacturer", PMtxtManufacturer, "")
                Else
                    maxiCase.SetValue("Manufacturer", "", "")
                End If
                If txtSerialNumberPM IsNot Nothing Then
                    maxiCase.SetValue("SerialNumber", txtSerialNumberPM, "")
                Else
                    maxiCase.SetValue("SerialNumber", "", "")
                End If

                profile.GetEntries().Add(maxiCase)
            Catch
                ' The fallback builds the same three fields, read from the first Win32_DiskDrive
                ' instance.
                mgtClass = New System.Management.ManagementClass("Win32_DiskDrive")
                moc = mgtClass.GetInstances()
                For Each mo As ManagementObject In moc

                    maxiCase = New HardwareEntry("y02")
                    If mo.Properties("Version").Value IsNot Nothing Then
                        maxiCase.SetValue("Version", mo.Properties("Version").Value.ToString(), "")
                    Else
                        maxiCase.SetValue("Version", "", "")
                    End If

                    If mo.Properties("Manufacturer").Value IsNot Nothing Then
                        maxiCase.SetValue("Manufacturer", mo.Properties("Manufacturer").Value.ToString(), "")
                    Else
                        maxiCase.SetValue("Manufacturer", "", "")
                    End If

                    If mo.Properties("SerialNumber").Value IsNot Nothing Then
                        maxiCase.SetValue("SerialNumber", mo.Properties("SerialNumber").Value.ToString(), "")
                    Else
                        maxiCase.SetValue("SerialNumber", "", "")
                    End If

                    profile.GetEntries().Add(maxiCase)

                    Exit For
                Next
            End Try

            ' profile.Write writes through sWriter into memS, and the returned bytes are whatever
            ' memS contains when ToArray is called.
            Dim memS As New System.IO.MemoryStream
            Dim sWriter As New System.IO.StreamWriter(memS)
            profile.Write(sWriter)
            Return memS.ToArray
        End Function

        ''' <summary>
        ''' Hashes the UTF-16LE bytes of str with SHA-256 and passes the 32-byte digest to
        ''' EncodeBytes. If the CryptoServiceProvider cannot be constructed, SHA256.Create is used
        ''' instead; both give the same digest.
        ''' </summary>
        Public Shared Function ComputeSha256Hex(str As String) As String
            Dim data() As Byte = System.Text.Encoding.Unicode.GetBytes(str)
            Dim hash As System.Security.Cryptography.HashAlgorithm = Nothing
            Try
                hash = New System.Security.Cryptography.SHA256CryptoServiceProvider
            Catch
                hash = System.Security.Cryptography.SHA256.Create()
            End Try
            Dim computeHash As Byte() = hash.ComputeHash(data)

            Return HardwareIdentifier.EncodeBytes(computeHash)
        End Function

        ''' <summary>
        ''' Returns the raw 32-byte digest. ComputeSha256Hex and ComputeSha256Base64 return
        ''' encodings of the same digest for the same input.
        ''' </summary>
        Public Shared Function ComputeSha256Bytes(str As String) As Byte()
            Dim data() As Byte = System.Text.Encoding.Unicode.GetBytes(str)

            Dim hash As System.Security.Cryptography.HashAlgorithm = Nothing
            Try
                hash = New System.Security.Cryptography.SHA256CryptoServiceProvider
            Catch
                hash = System.Security.Cryptography.SHA256.Create()
            End Try
            Dim computeHash = hash.ComputeHash(data)
            Return computeHash
        End Function

        ''' <summary>
        ''' Reverses the UTF-16LE byte array before hashing. For "AB", the bytes 41 00 42 00 become
        ''' 00 42 00 41, so the result differs both from hashing "AB" and from hashing "BA" (42 00
        ''' 41 00).
        ''' </summary>
        Public Shared Function ComputeReversedSha256(str As String) As Byte()
            Dim orgByte As Byte() = System.Text.Encoding.Unicode.GetBytes(str)
            Array.Reverse(orgByte)
            Dim data() As Byte = orgByte

            Dim hash As System.Security.Cryptography.HashAlgorithm = Nothing
            Try
                hash = New System.Security.Cryptography.SHA256CryptoServiceProvider
            Catch
                hash = System.Security.Cryptography.SHA256.Create()
            End Try
            Dim computeHash = hash.ComputeHash(data)
            Return computeHash
        End Function

        ''' <summary>
        ''' Base64 of the 32-byte digest is always 44 characters and ends in a single '=', because
        ''' 32 bytes leave 2 over after groups of 3.
        ''' </summary>
        Public Shared Function ComputeSha256Base64(str As String) As String
            Dim data() As Byte = System.Text.Encoding.Unicode.GetBytes(str)
            Dim hash As System.Security.Cryptography.HashAlgorithm = Nothing
            Try
                hash = New System.Security.Cryptography.SHA256CryptoServiceProvider
            Catch
                hash = System.Security.Cryptography.SHA256.Create()
            End Try
            Dim computeHash As Byte() = hash.ComputeHash(data)

            Return System.Convert.ToBase64String(computeHash)
        End Function

        ''' <summary>
        ''' Gets the profile from CollectHardwareProfile, converts it with CacheSettings.TreeToBytes
        ''' and writes it unencrypted. FileMode.Create overwrites any existing file. Unlike
        ''' SaveEncryptedText, no directory is created, so the parent folder must already exist.
        ''' </summary>
        Public Shared Sub SaveHardwareReport(filePath As String)
            Dim profile = HardwareIdentifier.CollectHardwareProfile()
            Dim dataByte As Byte() = HardwareIdentifier.CacheSettings.TreeToBytes(profile)

            Dim fs2 As New System.IO.FileStream(filePath, IO.FileMode.Create, IO.FileAccess.ReadWrite)
            fs2.Write(dataByte, 0, dataByte.Length)
            fs2.Close()
        End Sub

        ''' <summary>
        ''' Concatenates the selected identifiers in a fixed order: serial, enabled device serial,
        ''' composite id, UUID. Each getter is called only when its flag is set. Reordering these
        ''' blocks changes the string and every hash derived from it.
        ''' </summary>
        Friend Shared Function BuildSerialFingerprint(includeSerial As Boolean, includeDeviceSerial As Boolean, includeCompositeId As Boolean, includeUuid As Boolean) As String
            Dim result As String = ""

            If includeSerial Then
                result = GetSerialNumber()
            End If

            If includeDeviceSerial Then
                If result.Length > 0 Then result += ""
                result += GetEnabledDeviceSerial()
            End If

            If includeCompositeId Then
                If result.Length > 0 Then result += ""
                result += GetCompositeId()
            End If

            If includeUuid Then
                If result.Length > 0 Then result += ""
                result += GetSystemUuid()
            End If

            Return result

        End Function

        ''' <summary>
        ''' Follows the same order as BuildSerialFingerprint, but the first piece comes from
        ''' GetPrimaryIdentifier. With identical flags, the two results can differ only in that
        ''' first piece.
        ''' </summary>
        Friend Shared Function BuildFingerprintVariant(includePrimary As Boolean, includeDeviceSerial As Boolean, includeCompositeId As Boolean, includeUuid As Boolean) As String
            Dim result As String = ""

            If includePrimary Then
                result = GetPrimaryIdentifier()
            End If

            If includeDeviceSerial Then
                If result.Length > 0 Then result += ""
                result += GetEnabledDeviceSerial()
            End If

            If includeCompositeId Then
                If result.Length > 0 Then result += ""
                result += GetCompositeId()
            End If

            If includeUuid Then
                If result.Length > 0 Then result += ""
                result += GetSystemUuid()
            End If

            Return result

        End Function

    End Class
End Namespace
