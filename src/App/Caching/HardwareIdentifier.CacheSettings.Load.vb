Imports System.Runtime.InteropServices

Namespace App.Caching
Partial Friend NotInheritable Class HardwareIdentifier

    Partial Friend NotInheritable Class CacheSettings

#Region " License "

        ''' <summary>
        ''' Reads each setting from one section of the parsed document. Each field has its own Try
        ''' block, so a missing or malformed value falls back to a default instead of stopping the
        ''' load. Most flags default to False; AllowOffline, CheckClock, CheckRegistry and IsSealed
        ''' default to True; Eviction defaults to Trial_Days; Level and FormatVersion default to 1;
        ''' GracePeriod defaults to 5.
        ''' </summary>
        Public Sub LoadFromDocument(ByVal O_Ini As CacheStatistics)
            Dim Section As HardwareEntry

            ' The section lookup sits outside any Try. A failure here is not caught and ends the
            ' whole load before any field is set.
            Section = O_Ini.Sections.GetSection(StringTable.StringTable.GetString(26236))

            Try
                If Section.GetValue(StringTable.StringTable.GetString(24234)) IsNot Nothing Then
                    ' IsLocked2 changes only when the value is present and non-empty; an empty
                    ' string leaves the previous value in place. Boolean.Parse accepts only true
                    ' or false, ignoring case and surrounding spaces, so any other text throws and
                    ' sets False.
                    If Section.GetValue(StringTable.StringTable.GetString(24234)).Length > 0 Then IsLocked2 = Boolean.Parse(Section.GetValue(StringTable.StringTable.GetString(24234)))
                End If
            Catch
                IsLocked2 = False
            End Try

            Try
                If Section.GetValue(StringTable.StringTable.GetString(24276)) IsNot Nothing Then
                    ' The value must start with eight digits: characters 0 to 3 give the year, 4
                    ' to 5 the month and 6 to 7 the day. A shorter string makes Substring throw.
                    Dim sYear As String = Section.GetValue(StringTable.StringTable.GetString(24276)).Substring(0, 4)
                    Dim sMonth As String = Section.GetValue(StringTable.StringTable.GetString(24276)).Substring(4, 2)
                    Dim sDay As String = Section.GetValue(StringTable.StringTable.GetString(24276)).Substring(6, 2)
                    ' If parsing fails or the day does not exist in that month, the empty Catch
                    ' leaves IssueDate with whatever value it had before.
                    IssueDate = New Date(Convert.ToInt32(sYear), Convert.ToInt32(sMonth), Convert.ToInt32(sDay))
                End If
            Catch
            End Try

            ' This call has no Try, so any exception from GetValue or SetKey reaches the caller. A
            ' missing key passes on whatever GetValue returns, which the checks above show can be
            ' Nothing.
            Activation.SetKey(Section.GetValue(StringTable.StringTable.GetString(23066)))

            Try
                ' When the value is absent, IsBlocked is reset to False, so a reload never keeps a
                ' True from an earlier load. IsLocked2 above has no such reset.
                If Section.GetValue(StringTable.StringTable.GetString(25288)) IsNot Nothing Then IsBlocked = Boolean.Parse(Section.GetValue(StringTable.StringTable.GetString(25288))) Else IsBlocked = False
            Catch
                IsBlocked = False
            End Try

            Try
                If Section.GetValue(StringTable.StringTable.GetString(24078)) IsNot Nothing Then IsActivated = Boolean.Parse(Section.GetValue(StringTable.StringTable.GetString(24078))) Else IsActivated = False
            Catch
                IsActivated = False
            End Try

            Try
                ' AllowOffline ends up True both when the value is absent and when it cannot be
                ' parsed.
                If Section.GetValue(StringTable.StringTable.GetString(24116)) IsNot Nothing Then AllowOffline = Boolean.Parse(Section.GetValue(StringTable.StringTable.GetString(24116))) Else AllowOffline = True
            Catch
                AllowOffline = True
            End Try

            Try
                If Section.GetValue(StringTable.StringTable.GetString(24154)) IsNot Nothing Then CheckClock = Boolean.Parse(Section.GetValue(StringTable.StringTable.GetString(24154))) Else CheckClock = True
            Catch
                CheckClock = True
            End Try

            Try
                If Section.GetValue(StringTable.StringTable.GetString(24196)) IsNot Nothing Then CheckRegistry = Boolean.Parse(Section.GetValue(StringTable.StringTable.GetString(24196))) Else CheckRegistry = True
            Catch
                CheckRegistry = True
            End Try

            Try
                If Section.GetValue(StringTable.StringTable.GetString(25338)) IsNot Nothing Then IsHit = Boolean.Parse(Section.GetValue(StringTable.StringTable.GetString(25338))) Else IsHit = False
            Catch
                IsHit = False
            End Try

            Try
                ' Enum.Parse matches member names case-sensitively and also accepts numeric text,
                ' so "7" parses even if no member has that value. An unknown name throws and falls
                ' back to Trial_Days.
                If Section.GetValue(StringTable.StringTable.GetString(25392)) IsNot Nothing Then Eviction = DirectCast(System.Enum.Parse(GetType(LicenseEnums.ExpiryPolicy), Section.GetValue(StringTable.StringTable.GetString(25392))), LicenseEnums.ExpiryPolicy) Else Eviction = LicenseEnums.ExpiryPolicy.Trial_Days
            Catch
                Eviction = LicenseEnums.ExpiryPolicy.Trial_Days
            End Try

            Try
                ' Convert.ToInt32 accepts an optional sign and surrounding whitespace. Text such
                ' as "abc", or a number outside the Int32 range, throws and sets Level to 1.
                If Section.GetValue(StringTable.StringTable.GetString(25442)) IsNot Nothing Then Level = Convert.ToInt32(Section.GetValue(StringTable.StringTable.GetString(25442))) Else Level = 1
            Catch
                Level = 1
            End Try

            Try
                If Section.GetValue(StringTable.StringTable.GetString(25074)) IsNot Nothing Then IsDefault = Boolean.Parse(Section.GetValue(StringTable.StringTable.GetString(25074))) Else IsDefault = False
            Catch
                IsDefault = False
            End Try

            Try
                ' IsSealed decides where Digest comes from on the next step, so it must be read
                ' before Digest.
                If Section.GetValue(StringTable.StringTable.GetString(25136)) IsNot Nothing Then IsSealed = Boolean.Parse(Section.GetValue(StringTable.StringTable.GetString(25136))) Else IsSealed = True
            Catch
                IsSealed = True
            End Try

            If IsSealed = False Then
                ' When not sealed, the stored Base64 text is decoded with no Try. A missing or
                ' malformed value throws out of the method after all the earlier fields have
                ' already been set.
                Digest = Convert.FromBase64String(Section.GetValue(StringTable.StringTable.GetString(26272)))
            Else
                ' When sealed, any stored digest is ignored and a new one is computed from a fresh
                ' ActivationState.
                Dim TrialCode As Byte() = New ActivationState().ComputeDigest()
                Digest = TrialCode
            End If


            Try
                If Section.GetValue(StringTable.StringTable.GetString(25208)) IsNot Nothing Then HasIcon = Boolean.Parse(Section.GetValue(StringTable.StringTable.GetString(25208))) Else HasIcon = False
            Catch
                HasIcon = False
            End Try

            Try
                ' FormatVersion uses the same integer rules as Level: an absent or unparsable
                ' value gives 1.
                If Section.GetValue(StringTable.StringTable.GetString(24764)) IsNot Nothing Then FormatVersion = Convert.ToInt32(Section.GetValue(StringTable.StringTable.GetString(24764))) Else FormatVersion = 1
            Catch
                FormatVersion = 1
            End Try

            Try
                ' GracePeriod gets 5 when the value is absent or not a valid Int32.
                If Section.GetValue(StringTable.StringTable.GetString(24812)) IsNot Nothing Then GracePeriod = Convert.ToInt32(Section.GetValue(StringTable.StringTable.GetString(24812))) Else GracePeriod = 5
            Catch
                GracePeriod = 5
            End Try

            Try
                ' Notes takes whatever GetValue returns, including Nothing. The empty string is
                ' set only if the call itself throws.
                Notes = Section.GetValue(StringTable.StringTable.GetString(26192))
            Catch
                Notes = ""
            End Try

            Try
                ' Document is cleared first, so a missing or undecodable value leaves it Nothing
                ' instead of keeping the document from a previous load.
                Document = Nothing
                If Section.GetValue(StringTable.StringTable.GetString(26320)) IsNot Nothing Then
                    Dim sLogo As String = Section.GetValue(StringTable.StringTable.GetString(26320))
                    ' The text is a run of three-digit decimal groups, one per byte: "001255"
                    ' gives 2 bytes, 1 and 255. Integer division drops a trailing partial group,
                    ' so a length of 7 gives 7 \ 3 = 2 bytes.
                    Dim ByteLogo As Byte() = New Byte(sLogo.Length \ 3 - 1) {}

                    For i As Integer = 0 To ByteLogo.Length - 1
                        Dim [sByte] As String = sLogo.Substring(i * 3, 3)
                        ' A group above 255 or with non-digits makes Convert.ToByte throw. The
                        ' whole logo is then discarded and Document stays Nothing.
                        ByteLogo(i) = Convert.ToByte([sByte])
                    Next

                    Dim mStreamLogo As New System.IO.MemoryStream

                    mStreamLogo.Write(ByteLogo, 0, ByteLogo.Length)
                    ' Rewinding is required because after Write the position sits past the data,
                    ' and CacheStatistics would otherwise start reading there.
                    mStreamLogo.Position = 0

                    Document = New CacheStatistics(mStreamLogo)
                End If
            Catch
            End Try

            Try
                ' Properties is cleared before parsing. If a step fails partway, only the pairs
                ' added so far remain; if the value is absent, Split throws and Properties stays
                ' empty.
                Properties.Clear()
                Dim sLocal As String = Section.GetValue(StringTable.StringTable.GetString(23274))
                ' Items alternate key and value, separated by "|": "a|1|b|2" gives two pairs. With
                ' an odd count the last item is dropped, so five items give 5 \ 2 = 2 pairs.
                Dim Items As String() = sLocal.Split(New Char() {"|"c})
                For i1 As Integer = 0 To Items.Length \ 2 - 1
                    ' Each key and value gets the same two string-table replacements, applied in
                    ' this order, before it is added.
                    Properties.Add(Items(i1 * 2).Replace(StringTable.StringTable.GetString(23236), StringTable.StringTable.GetString(23230)).Replace(StringTable.StringTable.GetString(23252), StringTable.StringTable.GetString(15952)), Items(i1 * 2 + 1).Replace(StringTable.StringTable.GetString(23236), StringTable.StringTable.GetString(23230)).Replace(StringTable.StringTable.GetString(23252), StringTable.StringTable.GetString(15952)))
                Next
            Catch
            End Try
        End Sub

        '   Activation Code (Binary)
        Public Sub LoadFromBytes(ByVal ActivationCode_Bin As Byte())
            ' The input bytes are copied into a writable stream, which DecryptStream consumes to
            ' produce the bytes parsed below.
            Dim mStream As New System.IO.MemoryStream()
            mStream.Write(ActivationCode_Bin, 0, ActivationCode_Bin.Length)

            Dim S_L_1 As HardwareIdentifier = New HardwareIdentifier()
            Dim Bytes_Out1 As Byte() = S_L_1.DecryptStream(mStream, True)

            ' The decrypted bytes go into a stream sized to them and rewound, so CacheStatistics
            ' reads from the first byte. The stream is closed only after parsing has finished.
            Dim mStream1 As New System.IO.MemoryStream(Bytes_Out1.Length)
            mStream1.Position = 0
            mStream1.Write(Bytes_Out1, 0, Bytes_Out1.Length)
            mStream1.Position = 0
            Dim O_Ini As New CacheStatistics(mStream1)
            mStream1.Close()

            ' The parsed document is applied with Load rather than LoadFromDocument.
            Load(O_Ini)
        End Sub

        '   Activation Code (File)
        Public Sub LoadFromFile(ByVal ActivationCodeFile As String)
            ' FileMode.Open throws if the file does not exist. The whole file is read with one
            ' Read call into a buffer whose length must fit in an Int32, because of CInt.
            Dim o_FileStream As New System.IO.FileStream(ActivationCodeFile, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            o_FileStream.Position = 0
            Dim Bytes_In As Byte() = New Byte(CInt(o_FileStream.Length) - 1) {}
            o_FileStream.Read(Bytes_In, 0, Bytes_In.Length)
            o_FileStream.Close()

            '   Descriptografa
            Dim ActivationCode_Bin As Byte() = Bytes_In

            ' From here the steps match LoadFromBytes: copy, DecryptStream, parse from a rewound
            ' stream, then Load.
            Dim mStream As New System.IO.MemoryStream()
            mStream.Write(ActivationCode_Bin, 0, ActivationCode_Bin.Length)

            Dim S_L_1 As HardwareIdentifier = New HardwareIdentifier()
            Dim Bytes_Out1 As Byte() = S_L_1.DecryptStream(mStream, True)

            Dim mStream1 As New System.IO.MemoryStream(Bytes_Out1.Length)
            mStream1.Position = 0
            mStream1.Write(Bytes_Out1, 0, Bytes_Out1.Length)
            mStream1.Position = 0
            Dim O_Ini As New CacheStatistics(mStream1)
            mStream1.Close()

            Load(O_Ini)

            ' After loading, each non-empty text field is replaced by ResolvePath applied to it
            ' and the file path. CustomerName, ContactEmail and HelpPath are trimmed before both
            ' the test and the call; the others are passed as stored. Empty fields stay unchanged.
            If Me.LicenseOwner.Length > 0 Then LicenseOwner = ResolvePath(ActivationCodeFile, LicenseOwner)
            If Me.CompanyName.Length > 0 Then CompanyName = ResolvePath(ActivationCodeFile, CompanyName)
            If Me.CustomerName.Trim.Length > 0 Then CustomerName = ResolvePath(ActivationCodeFile, Me.CustomerName.Trim)
            If Me.ContactEmail.Trim.Length > 0 Then ContactEmail = ResolvePath(ActivationCodeFile, Me.ContactEmail.Trim)
            If Me.HelpPath.Trim.Length > 0 Then HelpPath = ResolvePath(ActivationCodeFile, Me.HelpPath.Trim)
            If Me.Prompt.Length > 0 Then Prompt = ResolvePath(ActivationCodeFile, Me.Prompt)
        End Sub

#End Region

        ''' <summary>
        ''' Runs the same decrypt, parse and Load sequence as LoadFromBytes.
        ''' </summary>
        Public Sub LoadFromEncodedBytes(ByVal ActivationCode_Bin As Byte())
            '   Descriptografa
            Dim ActivationCode_Bin1 As Byte() = ActivationCode_Bin

            Dim mStream As New IO.MemoryStream()
            mStream.Write(ActivationCode_Bin1, 0, ActivationCode_Bin1.Length)

            Dim S_L_1 As New HardwareIdentifier
            Dim Bytes_Out1 As Byte() = S_L_1.DecryptStream(mStream, True)

            Dim mStream1 As New IO.MemoryStream(Bytes_Out1.Length)
            mStream1.Position = 0
            mStream1.Write(Bytes_Out1, 0, Bytes_Out1.Length)
            mStream1.Position = 0
            Dim O_Ini As New CacheStatistics(mStream1)
            mStream1.Close()

            Load(O_Ini)
        End Sub

        ''' <summary>
        ''' With Use_Criptography set, the decrypted document holds a Base64 payload and a Base64
        ''' signature. ActivationState.Verify checks them against O_License's activation keys; only
        ''' if that succeeds is the payload loaded, otherwise activation is reset. Without the flag,
        ''' the bytes are decrypted and read directly by LoadFromDocument.
        ''' </summary>
        Public Sub ReadContent(ByVal Byt_File As Byte(), ByVal Use_Criptography As Boolean, ByVal O_License As HardwareIdentifier.CacheSettings)
            If Use_Criptography Then
                Dim ActivationCode_Bin As Byte() = Byt_File

                Dim mStream As New System.IO.MemoryStream()
                mStream.Write(ActivationCode_Bin, 0, ActivationCode_Bin.Length)

                Dim S_L_1 As HardwareIdentifier = New HardwareIdentifier()
                Dim Bytes_Out1 As Byte() = S_L_1.DecryptStream(mStream, True)

                Dim mStream1 As New System.IO.MemoryStream(Bytes_Out1.Length)
                mStream1.Position = 0
                mStream1.Write(Bytes_Out1, 0, Bytes_Out1.Length)
                mStream1.Position = 0
                Dim O_Ini As New CacheStatistics(mStream1)
                mStream1.Close()

                Dim Section As HardwareEntry = O_Ini.Sections.GetSection(StringTable.StringTable.GetString(26360))
                Dim Byt_P1 As Byte() = Convert.FromBase64String(Section.GetValue(StringTable.StringTable.GetString(26408)))
                Dim Byt_S1 As Byte() = Convert.FromBase64String(Section.GetValue(StringTable.StringTable.GetString(26438)))

                If ActivationState.Verify(O_License.Activation.Keys, Byt_P1, Byt_S1) Then
                    ReadContent(Byt_P1, False, O_License)
                Else
                    ' When verification fails, the existing keys are cleared before the
                    ' ActivationState is replaced. Any code still holding the old Keys collection
                    ' therefore sees it emptied too.
                    If Me.Activation IsNot Nothing Then
                        If Me.Activation.Keys IsNot Nothing Then
                            Me.Activation.Keys.Clear()
                        End If
                    End If

                    Me.Activation = New ActivationState
                End If

                Me.IsEncrypted = Use_Criptography
            Else
                '   Descriptografa
                Dim ActivationCode_Bin As Byte() = Byt_File

                ' In this branch the bytes still go through DecryptStream; the flag only skips the
                ' signature check.
                Dim mStream As New System.IO.MemoryStream()
                mStream.Write(ActivationCode_Bin, 0, ActivationCode_Bin.Length)

                Dim S_L_1 As HardwareIdentifier = New HardwareIdentifier()
                Dim Bytes_Out1 As Byte() = S_L_1.DecryptStream(mStream, True)

                Dim mStream1 As New System.IO.MemoryStream(Bytes_Out1.Length)
                mStream1.Position = 0
                mStream1.Write(Bytes_Out1, 0, Bytes_Out1.Length)
                mStream1.Position = 0
                Dim O_Ini As New CacheStatistics(mStream1)
                mStream1.Close()

                LoadFromDocument(O_Ini)

                Me.IsEncrypted = Use_Criptography
            End If
        End Sub

        ''' <summary>
        ''' Returns the decrypted document without applying it to this instance. Unlike the loaders,
        ''' this method does not close the stream given to CacheStatistics.
        ''' </summary>
        Public Function ParseDocument(ByVal ActivationCode_Bin As Byte()) As CacheStatistics
            '   Descriptografa
            Dim ActivationCode_Bin1 As Byte() = ActivationCode_Bin

            Dim mStream As New System.IO.MemoryStream()
            mStream.Write(ActivationCode_Bin1, 0, ActivationCode_Bin1.Length)

            Dim S_L_1 As HardwareIdentifier = New HardwareIdentifier()
            Dim Bytes_Out1 As Byte() = S_L_1.DecryptStream(mStream, True)

            Dim mStream1 As New System.IO.MemoryStream(Bytes_Out1.Length)
            mStream1.Position = 0
            mStream1.Write(Bytes_Out1, 0, Bytes_Out1.Length)
            mStream1.Position = 0
            Dim RetVal As New CacheStatistics(mStream1)

            Return RetVal
        End Function

        Public Sub LoadFileOrReset(ByVal ActivationCodeFile As String, ByVal Use_Criptography As Boolean, ByVal O_License As HardwareIdentifier.CacheSettings)
            ' File errors, decryption failures, parse errors and verification exceptions are all
            ' caught here together. Each one resets activation the same way a failed verification
            ' does in ReadContent, so the caller receives no exception from the load itself.
            Try
                '   Carrega Arquivo em Memória
                Dim o_FileStream As New System.IO.FileStream(ActivationCodeFile, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                o_FileStream.Position = 0
                Dim Bytes_In As Byte() = New Byte(CInt(o_FileStream.Length) - 1) {}
                o_FileStream.Read(Bytes_In, 0, Bytes_In.Length)
                o_FileStream.Close()

                Me.ReadContent(Bytes_In, Use_Criptography, O_License)
            Catch
                If Me.Activation IsNot Nothing Then
                    If Me.Activation.Keys IsNot Nothing Then
                        Me.Activation.Keys.Clear()
                    End If
                End If

                Me.Activation = New ActivationState
            End Try
        End Sub

        Public Sub LoadBytesOrReset(ByVal Bytes_In As Byte(), ByVal Use_Criptography As Boolean, ByVal O_License As HardwareIdentifier.CacheSettings)
            Try
                ' Same catch-and-reset behaviour as LoadFileOrReset, for bytes that are already in
                ' memory.
                Me.ReadContent(Bytes_In, Use_Criptography, O_License)
            Catch
                If Me.Activation IsNot Nothing Then
                    If Me.Activation.Keys IsNot Nothing Then
                        Me.Activation.Keys.Clear()
                    End If
                End If

                Me.Activation = New ActivationState
            End Try
        End Sub

        ''' <summary>
        ''' Reads the file and hands the bytes to ParseDocument. The state of this instance is left
        ''' unchanged.
        ''' </summary>
        Public Function ReadDocumentFile(ByVal ActivationCodeFile As String) As CacheStatistics
            '   Carrega Arquivo em Memória
            Dim o_FileStream As New System.IO.FileStream(ActivationCodeFile, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            o_FileStream.Position = 0
            Dim Bytes_In As Byte() = New Byte(CInt(o_FileStream.Length) - 1) {}
            o_FileStream.Read(Bytes_In, 0, Bytes_In.Length)
            o_FileStream.Close()

            Return ParseDocument(Bytes_In)
        End Function

        Public Sub SaveToFile2(ByVal ActivationCode_EncFile As String)
            ' Builds CacheStatistics directly from the path, with no DecryptStream step, and
            ' applies it with Load. It then resolves the text fields against that path, as
            ' LoadFromFile does.
            Load(New CacheStatistics(ActivationCode_EncFile))

            If Me.LicenseOwner.Length > 0 Then LicenseOwner = ResolvePath(ActivationCode_EncFile, LicenseOwner)
            If Me.CompanyName.Length > 0 Then CompanyName = ResolvePath(ActivationCode_EncFile, CompanyName)
            If Me.CustomerName.Trim.Length > 0 Then CustomerName = ResolvePath(ActivationCode_EncFile, Me.CustomerName.Trim)
            If Me.ContactEmail.Trim.Length > 0 Then ContactEmail = ResolvePath(ActivationCode_EncFile, Me.ContactEmail.Trim)
            If Me.HelpPath.Trim.Length > 0 Then HelpPath = ResolvePath(ActivationCode_EncFile, Me.HelpPath.Trim)
            If Me.Prompt.Length > 0 Then Prompt = ResolvePath(ActivationCode_EncFile, Me.Prompt)
        End Sub
    End Class

#Region "Private Structures"
    ''' <summary>
    ''' Like every Structure, this one is marshaled in sequential layout, so its fields reach native
    ''' code in declaration order.
    ''' </summary>
    Private Structure NativePairEntry
        Public PairKey As NativeKeyRecord
        Public PairValue As NativeTokenHandle
        Public PairTag As IntPtr
    End Structure

    Friend Structure NativeText16
        ''' <summary>
        ''' Max length: 16 characters
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=16)>Public Text As String
    End Structure

    ''' <summary>
    ''' Neither character field sets a CharSet, so FullName and ShortName marshal as inline buffers
    ''' of 260 and 132 one-byte characters. Digest is marshaled as 8 inline bytes.
    ''' </summary>
    Friend Structure AdapterInfoBuffer
        Public Parent As IntPtr
        Public ProcessId As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)>Public FullName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=132)>Public ShortName As String
        Public Size As UInteger
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)>Public Digest As Byte()
        Public Version As Integer
        Public EntryFlags As UInt32
        Public ReservedValue As UInt32
        Public ModuleHandle As IntPtr
        Public Start As NativeVolumeInfo
        Public [End] As NativeVolumeInfo
        Public Limit As NativeVolumeInfo
        ''' <summary>
        ''' By default a Boolean field marshals as a four-byte value, not one byte, which affects
        ''' the offsets of the fields after it.
        ''' </summary>
        Public IsLoaded As Boolean
        Public Minimum As NativeVolumeInfo
        Public Maximum As NativeVolumeInfo
        Public Depth As Integer
        Public Rank As Integer
    End Structure

    Private Structure NativeFileRecord
        Public SizeLow As UInteger
        Public SizeHigh As UInteger
        ''' <summary>
        ''' With the default charset, these Char fields marshal as one byte each, packed next to the
        ''' two Byte fields that follow.
        ''' </summary>
        Public FirstChar As Char
        Public SecondChar As Char
        Public Flags As Byte
        Public Mode As Byte
        Public CreatedTime As UInteger
        Public AccessTime As UInteger
        Public WriteTime As UInteger
        Public Attributes As UInteger
        Public Kind As NativeAttributeInfo
        Public Reserved As UInteger
        Public OwnerHandle As IntPtr
    End Structure

    ''' <summary>
    ''' Two NativeText16 values are embedded inline between Handle and Level. Every NativeVolumeInfo
    ''' inside AdapterInfoBuffer therefore carries both fixed buffers.
    ''' </summary>
    Friend Structure NativeVolumeInfo
        Public Handle As IntPtr

        Public LowerBound As NativeText16
        Public UpperBound As NativeText16

        Public Level As Integer
    End Structure

#End Region

End Class
End Namespace
