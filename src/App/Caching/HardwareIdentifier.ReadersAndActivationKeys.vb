Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.IO

Namespace App.Caching
Partial Friend NotInheritable Class HardwareIdentifier
#Region "Classes used in HardwareIdentifier"

#Region "netInfo"
    Friend Class MacAddressReader

        <DllImport("iphlpapi.dll", EntryPoint:="GetAdaptersInfo", CharSet:=CharSet.Ansi)> _
        Public Shared Function GetAdaptersInfo(ByVal pAdapterInfo As IntPtr, ByRef pOutBufLen As Long) As Integer
        End Function
        ''' <summary>
        ''' 获取网卡硬件地址
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Shared Function GetMacAddress() As String
            Dim mac As String = String.Empty
            Try
                '调用API函数获取Mac地址
                Dim stAdapter As New AdapterInfoBuffer
                Dim lpAdapter As New Long
                lpAdapter = Marshal.SizeOf(GetType(AdapterInfoBuffer))
                Dim pIntPtr As IntPtr = Marshal.AllocHGlobal(New IntPtr(lpAdapter))
                ' 0x6F is ERROR_BUFFER_OVERFLOW. GetAdaptersInfo then writes the required size
                ' into lpAdapter, so the buffer is grown and the call retried once.
                Dim umErr As Integer = GetAdaptersInfo(pIntPtr, lpAdapter)
                If umErr = &H6F Then
                    pIntPtr = Marshal.ReAllocHGlobal(pIntPtr, New IntPtr(lpAdapter))
                    umErr = GetAdaptersInfo(pIntPtr, lpAdapter)
                End If
                If umErr = 0 Then
                    Dim pTmpIntPtr As IntPtr = pIntPtr
                    ' Only the first adapter in the returned list is read.
                    stAdapter = CType(Marshal.PtrToStructure(pTmpIntPtr, GetType(AdapterInfoBuffer)), AdapterInfoBuffer)
                    '将Mac地址转变为可读字符串
                    For pho As Long = 0 To stAdapter.Size - 1
                        ' Each address byte is formatted and appended in order.
                        mac &= stAdapter.Digest(pho).ToString(StringTable.StringTable.GetString(14360))
                    Next
                    Marshal.FreeHGlobal(pIntPtr)
                Else
                    Marshal.FreeHGlobal(pIntPtr)
                End If
            Catch
            End Try
            ' Any failure, including a swallowed exception, yields DefaultMacAddress instead of an
            ' empty string.
            If mac = String.Empty Then
                mac = DefaultMacAddress
            End If
            Return mac
        End Function
    End Class

#End Region

#Region "hdid"

    ''' <summary>
    ''' 获取硬盘序列号
    ''' </summary>
    Friend Class DiskSerialReader

        ''' <summary>
        ''' 取硬盘序列号 api
        ''' </summary>
        ''' <param name="lpFileName">需要操作的文件名(设备名)</param>
        ''' <param name="dwDesiredAccess">访问权限</param>
        ''' <param name="dwShareMode">共享模式</param>
        ''' <param name="lpSecurityAttributes">传null</param>
        ''' <param name="dwCreationDisposition">创建方式</param>
        ''' <param name="dwFlagsAndAttributes">其它属性</param>
        ''' <param name="hTemplateFile">传null</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <DllImport("Kernel32.dll", EntryPoint:="CreateFile")> _
        Private Shared Function CreateFile( _
        ByVal lpFileName As String, _
        ByVal dwDesiredAccess As UInt32, _
        ByVal dwShareMode As Int32, _
        ByVal lpSecurityAttributes As IntPtr, _
        ByVal dwCreationDisposition As Int32, _
        ByVal dwFlagsAndAttributes As Int32, _
        ByVal hTemplateFile As IntPtr) As IntPtr
        End Function
        ''' <summary>
        ''' 关闭文件句柄
        ''' </summary>
        ''' <param name="hObject">控制柄</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <DllImport("Kernel32.dll", EntryPoint:="CloseHandle")> _
        Private Shared Function CloseHandle(ByVal hObject As IntPtr) As Boolean
        End Function
        ''' <summary>
        ''' 应用程序向设备驱动程序发送一个控制码，命令设备驱动程序执行指定的操作。
        ''' </summary>
        ''' <param name="hDevice">驱动句柄</param>
        ''' <param name="dwIoControlCode">控制代码</param>
        ''' <param name="lpInBuffer">输入结构缓冲区</param>
        ''' <param name="nInBufferSize">缓冲区长度</param>
        ''' <param name="lpOutBuffer">输出结构缓冲区</param>
        ''' <param name="nOutBufferSize">缓冲区长度</param>
        ''' <param name="lpBytesReturned">缓冲区大小</param>
        ''' <param name="lpOverlapped">覆盖结构</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <DllImport("Kernel32.dll", EntryPoint:="DeviceIoControl", SetLastError:=True)> _
        Friend Shared Function DeviceIoControl(ByVal hDevice As IntPtr, ByVal dwIoControlCode As UInteger, ByVal lpInBuffer As IntPtr, _
        ByVal nInBufferSize As UInteger, <Out()> ByVal lpOutBuffer As IntPtr, ByVal nOutBufferSize As UInteger, ByRef lpBytesReturned As UInteger, ByVal lpOverlapped As IntPtr) As Boolean

        End Function

        ''' <summary>
        ''' 获取硬盘序列号
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Shared Function GetDiskSerialNumber() As String
            Try
                Dim i As Int32 = 0
                Dim max As Int32 = 16
                '尝试取出16个
                For i = 0 To max - 1
                    Dim devName As String = StringTable.StringTable.GetString(15868) & i.ToString()

                    Const FILE_SHARE_READ As Int32 = &H1
                    Const FILE_SHARE_WRITE As Int32 = &H2
                    Const OPEN_EXISTING As Int32 = 3

                    Dim hDevice As IntPtr
                    If System.Environment.OSVersion.Platform = PlatformID.Win32NT Then
                        ' Access 0 asks only for a handle to query the device, not read or write
                        ' rights. Read and write sharing avoid conflicts with other users of the
                        ' disk.
                        hDevice = DiskSerialReader.CreateFile(devName, 0, FILE_SHARE_READ Or FILE_SHARE_WRITE, IntPtr.Zero, OPEN_EXISTING, 0, IntPtr.Zero)
                    Else
                        hDevice = DiskSerialReader.CreateFile(StringTable.StringTable.GetString(15906), 0, 0, IntPtr.Zero, 1, 0, IntPtr.Zero)
                    End If
                    '如果失败,就跳出并关闭句柄，释放资源
                    If hDevice.ToInt32() = -1 Then
                        DiskSerialReader.CloseHandle(hDevice)
                        Continue For
                    End If

                    ' IOCTL_STORAGE_QUERY_PROPERTY, asking for the standard device property.
                    Const IOCTL_STORAGE_QUERY_PROPERTY As Int32 = &H2D1400
                    '设置访问内存AS NULL
                    Dim querysType As New NativePairEntry
                    querysType.PairKey = NativeKeyRecord.StorageDeviceProperty
                    querysType.PairValue = NativeTokenHandle.PropertyStandardQuery

                    Dim unManagedBufferSize As UInteger = CType(Marshal.SizeOf(querysType), UInt32)
                    Dim inBufferPtr As IntPtr = Marshal.AllocHGlobal(CType(unManagedBufferSize, Int32))
                    Marshal.StructureToPtr(querysType, inBufferPtr, True) '将托管对象的信息封送到以前分配的非托管块。
                    '分配内存
                    Dim outBufferPtr As IntPtr = Marshal.AllocHGlobal(1024)
                    Dim uret As UInteger = 0
                    '控制硬件
                    Dim ret As Boolean = DiskSerialReader.DeviceIoControl(hDevice, IOCTL_STORAGE_QUERY_PROPERTY, inBufferPtr, unManagedBufferSize, outBufferPtr, 1024, uret, IntPtr.Zero)
                    If ret = True Then
                        '取出硬盘的序列号等信息
                        Dim devInfo As NativeFileRecord = CType(Marshal.PtrToStructure(outBufferPtr, GetType(NativeFileRecord)), NativeFileRecord)
                        Dim serial As String = String.Empty
                        Dim i64outB As Int64 = outBufferPtr.ToInt64()
                        ' Attributes is used as a byte offset from the start of the output buffer
                        ' to an ANSI string. Zero means the device reported none.
                        If devInfo.Attributes <> 0UI Then
                            serial = Marshal.PtrToStringAnsi(New IntPtr(i64outB + devInfo.Attributes))
                        End If
                        ' Unmanaged memory and the handle are released before returning the
                        ' serial. Otherwise they are released after the check, before the next
                        ' device number.
                        If Not serial Is Nothing AndAlso serial.Length > 0 Then
                            Marshal.FreeHGlobal(outBufferPtr)
                            Marshal.FreeHGlobal(inBufferPtr)
                            DiskSerialReader.CloseHandle(hDevice)
                            Return serial
                        End If
                    End If
                    Marshal.FreeHGlobal(outBufferPtr)
                    Marshal.FreeHGlobal(inBufferPtr)
                    DiskSerialReader.CloseHandle(hDevice)
                Next
            Catch
            End Try
            ' Returned when no device gives a serial or an exception occurs.
            Return StringTable.StringTable.GetString(15934)
        End Function
    End Class

#End Region

#Region "RSA"
    Partial Friend NotInheritable Class ActivationState
        Private _rsaCipher As RsaCipher
        Private _keyBytes() As Byte = New Byte() {}
        Private _keyXml As String = StringTable.StringTable.GetString(15001)
        Private _usesRawKey As Boolean

        ''' <summary>
        ''' Creates a new instance with a random key and a new RSA cipher
        ''' </summary>
        Public Sub New()
            ' Default state: a random 32-byte key and a fresh cipher. Exceptions are swallowed, so
            ' the fields may keep their initial values.
            Try
                Dim rng As New RNGCryptoServiceProvider()
                _keyBytes = New Byte(31) {}
                rng.GetBytes(_keyBytes)
                _rsaCipher = New RsaCipher()
                _usesRawKey = False
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Loads the private key from the specified file
        ''' </summary>
        ''' <param name="sFile">The file to load from</param>
        Friend Sub LoadKey(ByVal sFile As String)
            Try
                Dim theOldStream As Stream = New FileStream(sFile, FileMode.Open, FileAccess.Read, FileShare.Read)
                Dim ser As New BinaryReader(theOldStream)
                Dim TrueForBinary As Boolean = False
                ' A file of exactly 32 bytes is taken as a raw key. Any other file is read as one
                ' line in the form base64key|xmlkey.
                If ser.BaseStream.Length = 32 Then
                    SetKeyBytes(New Byte(CInt(ser.BaseStream.Length) - 1) {})
                    SetKeyBytes(ser.ReadBytes(CInt(ser.BaseStream.Length)))
                    TrueForBinary = True
                    _usesRawKey = True
                End If

                ser.Close()
                theOldStream.Close()

                If TrueForBinary = False Then
                    _usesRawKey = False
                    Using reader As New StreamReader(sFile)
                        Dim sAll As String = reader.ReadLine()
                        Dim sValues() As String = sAll.Split(New Char() {"|"c})
                        _keyBytes = Convert.FromBase64String(sValues(0))
                        _keyXml = sValues(1)
                        _rsaCipher = New RsaCipher()
                        GetCipher().FromXmlString(_keyXml)

                        ' If the XML length differs from the public-only export, the stored XML is
                        ' replaced by the full export including private parameters. XML whose
                        ' length matches the public-only export is kept as loaded.
                        If _keyXml.Length <> GetCipher().ToXmlString(False).Length Then
                            _keyXml = GetCipher().ToXmlString(True)
                        End If
                    End Using
                End If
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Loads the private key from the specified string
        ''' </summary>
        ''' <param name="sKeys">The keys to load from</param>
        Friend Sub SetKey(ByVal sKeys As String)
            Try
                sKeys = sKeys.Trim()
                Try
                    ' Accepted forms: empty gives a new random key; 32 characters give the low
                    ' byte of each character; 96 characters give 32 three-digit decimals; anything
                    ' else is read as base64key|xmlkey.
                    If sKeys = String.Empty OrElse sKeys.Length = 0 Then
                        Dim rng As New RNGCryptoServiceProvider()
                        _keyBytes = New Byte(31) {}
                        rng.GetBytes(_keyBytes)
                        _rsaCipher = New RsaCipher()
                        _usesRawKey = False

                    ElseIf sKeys.Length = 32 Then
                        _keyBytes = New Byte(31) {}

                        For i As Integer = 0 To 32 - 1
                            _keyBytes(i) = CByte(AscW(sKeys.ToCharArray()(i)) And &HFF)
                        Next
                    ElseIf sKeys.Length = 96 Then
                        _keyBytes = New Byte(31) {}

                        For i As Integer = 0 To 32 - 1
                            ' Example: "065066…" gives bytes 65 and 66. A group above 255 throws
                            ' and falls through to the random-key branch.
                            _keyBytes(i) = Convert.ToByte(sKeys.Substring(i * 3, 3))
                        Next
                        _usesRawKey = True
                    Else
                        _usesRawKey = False
                        Dim sAll As String = sKeys
                        ' Without a "|" there is no second element, so the index fails and the
                        ' catch below takes over.
                        Dim sValues() As String = sAll.Split(New Char() {"|"c})
                        _keyBytes = Convert.FromBase64String(sValues(0))
                        _keyXml = sValues(1)
                        _rsaCipher = New RsaCipher()
                        GetCipher().FromXmlString(_keyXml)

                        If _keyXml.Length <> GetCipher().ToXmlString(False).Length Then
                            _keyXml = GetCipher().ToXmlString(True)
                        End If
                    End If
                Catch
                    ' The key is invalid
                    Dim rng As New RNGCryptoServiceProvider()
                    _keyBytes = New Byte(31) {}
                    rng.GetBytes(_keyBytes)
                    _rsaCipher = New RsaCipher()
                    GetCipher().FromXmlString(_keyXml)
                    _usesRawKey = False
                End Try
            Catch
            End Try
        End Sub

    End Class
#End Region
#End Region

End Class
End Namespace
