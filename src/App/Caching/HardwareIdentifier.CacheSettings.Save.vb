Imports System.IO
Imports StringTable.StringTable

Namespace App.Caching
    Partial Friend NotInheritable Class HardwareIdentifier

        Partial Friend NotInheritable Class CacheSettings


            Public IsActivated As Boolean
            Public IsDefault As Boolean
            Public HasIcon As Boolean
            Public IsBlocked As Boolean
            Public IsLocked2 As Boolean
            Public IsHit As Boolean
            Public Eviction As LicenseEnums.ExpiryPolicy

            ''' <summary>
            ''' Builds a single entry holding every setting as a named string field. The tree is
            ''' only built here; encryption happens in the callers.
            ''' </summary>
            Public Function ToTree() As CacheStatistics


                Dim tree As New CacheStatistics
                Dim entry As New HardwareEntry(GetString(26236))


                Dim activationHex As String = ""
                Dim i As Integer
                ' Each activation byte is formatted with the same format string and appended with
                ' no separator between bytes.
                For i = 0 To Activation.GetBytes().Length - 1
                    activationHex = activationHex & Activation.GetBytes()(i).ToString(GetString(15124))
                Next
                entry.SetValue(GetString(23066), activationHex, "")

                entry.SetValue(GetString(24234), IsLocked2.ToString(), "")
                entry.SetValue(GetString(24276), IssueDate.Year.ToString(GetString(15132)) + IssueDate.Month.ToString(GetString(15140)) + IssueDate.Day.ToString(GetString(15140)), "")

                entry.SetValue(GetString(25288), IsBlocked.ToString(), "")
                entry.SetValue(GetString(24078), IsActivated.ToString(), "")


                entry.SetValue(GetString(24116), AllowOffline.ToString(), "")

                entry.SetValue(GetString(24154), CheckClock.ToString(), "")
                entry.SetValue(GetString(24196), CheckRegistry.ToString(), "")
                entry.SetValue(GetString(25338), IsHit.ToString(), "")
                entry.SetValue(GetString(25392), Eviction.ToString, "")
                entry.SetValue(GetString(25442), Level.ToString, "")
                entry.SetValue(GetString(25074), IsDefault.ToString(), "")


                ' Digest is overwritten on every call with a fresh ActivationState's bytes, so any
                ' value set beforehand is never written.
                Digest = New ActivationState().GetBytes()
                entry.SetValue(GetString(26272), Convert.ToBase64String(Digest), "")


                entry.SetValue(GetString(25136), IsSealed.ToString(), "")
                entry.SetValue(GetString(25208), HasIcon.ToString(), "")
                entry.SetValue(GetString(24764), FormatVersion.ToString(), "")
                entry.SetValue(GetString(24812), GracePeriod.ToString(), "")


                Dim m As New MemoryStream()
                Dim streamWriter As New StreamWriter(m)

                ' Document must be set, or this line throws.
                Document.Write(streamWriter)


                Dim documentBytes() As Byte = m.ToArray()

                Dim documentHex As String = ""
                Dim j As Integer
                For j = 0 To documentBytes.Length - 1
                    documentHex = documentHex & documentBytes(j).ToString(GetString(15124))
                Next

                streamWriter.Close()
                m.Close()
                entry.SetValue(GetString(26320), documentHex, "")

                entry.SetValue(GetString(26192), Notes, "")


                Dim buf As String = ""
                ' Hashtable enumeration order is unspecified, so the pair order in this field can
                ' differ between saves. A Properties value of Nothing throws here.
                Dim en As System.Collections.IDictionaryEnumerator = Properties.GetEnumerator

                Do While (en.MoveNext)
                    ' The separator is replaced inside keys and values before being appended, so
                    ' separators in the data never match the ones added between pairs.
                    buf = buf &
                    en.Key.ToString.Replace(GetString(23230), GetString(23236)).Replace(GetString(15952), GetString(23252)) &
                    GetString(15952) &
                    en.Value.ToString.Replace(GetString(23230), GetString(23236)).Replace(GetString(15952), GetString(23252)) &
                    GetString(15952)
                Loop
                ' This replacement covers the whole joined text, including the separators added in
                ' the loop.
                buf = buf.Replace(GetString(6840), GetString(23268))
                entry.SetValue(GetString(23274), buf, "")


                tree.GetEntries().Add(entry)

                Return tree
            End Function

            ''' <summary>
            ''' ToBytes, ToBytesPretty and ToBytesEncoded differ only in the two flags passed to
            ''' BuildReport.
            ''' </summary>
            Public Function ToBytes() As Byte()
                Dim uh As CacheStatistics = BuildReport(False, False)

                Dim ms As New MemoryStream()
                Dim streamWriter As New StreamWriter(ms)

                uh.Write(streamWriter)
                Dim xmlProject As New HardwareIdentifier()

                Return xmlProject.EncryptStream(ms, True)
            End Function


            Public Function ToBytesPretty() As Byte()
                Dim uh As CacheStatistics = BuildReport(True, False)

                Dim ms As New MemoryStream()
                Dim streamWriter As New StreamWriter(ms)

                uh.Write(streamWriter)
                Dim xmlProject As New HardwareIdentifier()

                Return xmlProject.EncryptStream(ms, True)
            End Function

            Public Function ToBytesEncoded() As Byte()
                Dim uh As CacheStatistics = BuildReport(False, True)

                Dim ms As New MemoryStream()
                Dim streamWriter As New StreamWriter(ms)

                uh.Write(streamWriter)
                Dim xmlProject As New HardwareIdentifier()

                Return xmlProject.EncryptStream(ms, True)
            End Function

            Public Function ToBytesFromTree() As Byte()
                Dim uh As CacheStatistics = ToTree()

                Dim ms As New MemoryStream()
                Dim streamWriter As New StreamWriter(ms)

                uh.Write(streamWriter)
                Dim xmlProject As New HardwareIdentifier()

                Return xmlProject.EncryptStream(ms, True)
            End Function

            Public Shared Function TreeToBytes(up As CacheStatistics) As Byte()
                Dim ms As New MemoryStream()
                Dim streamWriter As New StreamWriter(ms)
                up.Write(streamWriter)
                Dim xmlProject As New HardwareIdentifier()
                Return xmlProject.EncryptStream(ms, True)
            End Function

            ''' <summary>
            ''' The tree is encrypted once, then wrapped with Buffer by Protect and encrypted again.
            ''' FileMode.Create replaces any existing file.
            ''' </summary>
            Public Sub SaveToFile(filePath As String)
                Dim upa As Byte() = ToBytesFromTree()

                upa = Protect(upa)

                Dim fileStream As FileStream = New FileStream(filePath, FileMode.Create, FileAccess.ReadWrite)

                fileStream.Write(upa, 0, upa.Length)

                fileStream.Close()

            End Sub

            ''' <summary>
            ''' Buffer must be set, because Convert.ToBase64String throws on Nothing. This outer
            ''' layer passes False to EncryptStream, while the inner tree passes True.
            ''' </summary>
            Public Function Protect(data As Byte()) As Byte()

                Dim upF As New CacheStatistics
                Dim go1 As CacheStatistics = upF

                Dim entry As New HardwareEntry(GetString(26360))

                entry.SetValue(GetString(26408), Convert.ToBase64String(data), "")
                entry.SetValue(GetString(26438), Convert.ToBase64String(Buffer), "")

                go1.GetEntries().Add(entry)

                Dim m As New MemoryStream()
                Dim ssa As New StreamWriter(m)

                go1.Write(ssa)

                Dim xmlProject As New HardwareIdentifier()
                Return xmlProject.EncryptStream(m, False)
            End Function

            Public Sub SaveCompactToFile(filePath As String)


                Dim uh As Byte() = ToBytes()

                Dim fileStream As FileStream = New FileStream(filePath, FileMode.Create, FileAccess.ReadWrite)

                fileStream.Write(uh, 0, uh.Length)

                fileStream.Close()


            End Sub

            Public Function MakeRelativePath(basePath As String, targetPath As String) As String
                Try
                    ' ToUpper makes the match case-insensitive. IndexOf accepts the base directory
                    ' anywhere in the target's directory, not only at its start.
                    If (Path.GetDirectoryName(targetPath.Replace(GetString(26476), "").Replace(GetString(26482), "")).ToUpper() & GetString(476)) _
                            .IndexOf((Path.GetDirectoryName(basePath) & GetString(476)).ToUpper()) >= 0 Then
                        ' Cuts from the unstripped target. Example: base C:\Docs\deck.pptx gives
                        ' "C:\Docs" (7 chars), so C:\Docs\img\a.png becomes "img\a.png" after the
                        ' backslash trim.
                        Return targetPath.Substring(Path.GetDirectoryName(basePath).Length).Trim("\"c)
                    Else
                        Return targetPath
                    End If
                Catch
                    Return targetPath
                End Try
            End Function


            Public Function ResolvePath(basePath As String, targetPath As String) As String
                Try
                    ' Values starting with "<" pass through untouched, except the one listed
                    ' value.
                    If targetPath IsNot Nothing AndAlso targetPath.Length > 0 AndAlso targetPath(0) = "<"c AndAlso targetPath <> GetString(26488) Then Return targetPath
                    If Not Path.IsPathRooted(targetPath.Replace(GetString(26476), "").Replace(GetString(26482), "")) Then
                        ' Example: base C:\Docs\deck.pptx and img\a.png give C:\Docs\img\a.png.
                        Return Path.GetDirectoryName(basePath) & "\" & targetPath
                    Else
                        Return targetPath
                    End If
                Catch
                    Return targetPath
                End Try
            End Function


            ''' <summary>
            ''' Path fields are converted only for the write and then restored, so the object keeps
            ''' its original paths afterwards. Every field must be non-Nothing, or .Length or .Trim
            ''' throws.
            ''' </summary>
            Public Sub SaveWithRelativePaths(filePath As String, compact As Boolean)
                Dim savedOwner As String = LicenseOwner
                Dim savedCompany As String = CompanyName
                Dim savedCustomer As String = CustomerName
                Dim savedEmail As String = ContactEmail
                Dim savedHelp As String = HelpPath

                ' Prompt is trimmed before its copy is taken, so it stays trimmed after the call.
                Prompt = Prompt.Trim()


                Dim savedPrompt As String = Prompt
                If LicenseOwner.Length > 0 Then
                    LicenseOwner = MakeRelativePath(filePath, LicenseOwner)
                End If
                If CompanyName.Length > 0 Then
                    CompanyName = MakeRelativePath(filePath, CompanyName)
                End If
                If CustomerName.Trim().Length > 0 Then
                    CustomerName = MakeRelativePath(filePath, CustomerName.Trim())
                End If
                If ContactEmail.Trim().Length > 0 Then
                    ContactEmail = MakeRelativePath(filePath, ContactEmail.Trim())
                End If
                If Prompt.Length > 0 Then
                    Prompt = MakeRelativePath(filePath, Prompt)
                End If
                If HelpPath.Trim().Length > 0 Then
                    HelpPath = MakeRelativePath(filePath, HelpPath.Trim())
                End If


                If compact = False Then
                    ' The non-compact form uses the tree's own Save rather than EncryptStream.
                    BuildReport(False, False).Save(filePath)
                Else
                    Dim uh As Byte() = ToBytes()
                    Dim fileStream As FileStream = New FileStream(filePath, FileMode.Create, FileAccess.ReadWrite)
                    fileStream.Write(uh, 0, uh.Length)
                    fileStream.Close()
                End If

                LicenseOwner = savedOwner
                CompanyName = savedCompany
                HelpPath = savedHelp
                Prompt = savedPrompt
                CustomerName = savedCustomer
                ContactEmail = savedEmail


            End Sub
        End Class

    End Class
End Namespace
