' Tracks usage limits through counters kept in two text files and one registry DWORD. Each counter
' routine adds one on every call and clears the shared flag CNTBl once a count passes 200. 菜单 also
' clears CNTBl when its file is missing, and both file routines clear it when the file is too
' short. Nothing here sets CNTBl back to True, so callers read it after running the checks. D1DDD
' separately decides blll from the DLL's write time, the DLL's presence and a registry marker.
Namespace PPTJingLing
Module Module2
    Public blll As Boolean = False
    Private arrr = {41398, 87, 79, 82, 68, 48811, 49641, 41399, 47047, 54781, 51901, 45286, 54211, 48039, 41900, 51179, 54951, 46038, 47610, 45818, 54781, 45286, 41889}
    ''' <summary>
    ''' blll is set first and stays True only when every nested check passes: the DLL's write time
    ''' is on or before the fixed date, Dir finds it by that exact name, and RegRead2 returns the
    ''' marker. Any other path falls through and resets it to False.
    ''' </summary>
    Public Sub D1DDD()
        blll = True
        Dim fi As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(Paths & "\PPTJingLing.dll")
        If fi.LastWriteTime <= #9/15/2017 10:00:00 PM# Then
            If Dir(Paths & "\PPTJingLing.dll") = "PPTJingLing.dll" Then
                If RegRead2("Paths2") = "lanvetecPPT" Then Exit Sub
            End If
        End If
        blll = False
    End Sub
    Public ww As String = ""
    ''' <summary>
    ''' The text is built from character codes with the literal 200 embedded, and it matches what
    ''' WeiZC shows in its message box.
    ''' </summary>
    Public QQQQQ As String = Chr(46513) & Chr(51120) & Chr(45797) & Chr(48382) & Chr(52906) & Chr(51924) &
        Chr(54211) & Chr(45286) & Chr(41900) & "200" & Chr(46286) & Chr(51924) & Chr(54211) & Chr(51368) &
        Chr(53969) & Chr(54211) & Chr(52714) & Chr(41900) & Chr(51179) & Chr(51897) & Chr(54211) & Chr(54781) &
        Chr(51901) & Chr(45286) & Chr(45502) & Chr(41379) & vbLf & Chr(51431) & Chr(47611) & Chr(53930) &
        Chr(53430) & Chr(54488) & Chr(45797) & Chr(48382) & Chr(41900) & Chr(51179) & Chr(48632) & Chr(51435) &
        Chr(49112) & Chr(54982) & Chr(50150) & Chr(45285) & Chr(54992) & Chr(54738) & Chr(46525) & Chr(45797) &
        Chr(48382) & Chr(41900) & Chr(51387) & Chr(47859) & Chr(46563) & Chr(53430) & Chr(54488) & Chr(41379)
    Public CNTBl As Boolean = True
    Public abc
    Public Sub WeiZC()
        MsgBox(Chr(46513) & Chr(51120) & Chr(45797) & Chr(48382) & Chr(52906) & Chr(51924) &
            Chr(54211) & Chr(45286) & Chr(41900) & "200" & Chr(46286) & Chr(51924) & Chr(54211) & Chr(51368) &
            Chr(53969) & Chr(54211) & Chr(52714) & Chr(41900) & Chr(51179) & Chr(51897) & Chr(54211) & Chr(54781) &
            Chr(51901) & Chr(45286) & Chr(45502) & Chr(41379) & vbLf & Chr(51431) & Chr(47611) & Chr(53930) &
            Chr(53430) & Chr(54488) & Chr(45797) & Chr(48382) & Chr(41900) & Chr(51179) & Chr(48632) & Chr(51435) &
            Chr(49112) & Chr(54982) & Chr(50150) & Chr(45285) & Chr(54992) & Chr(54738) & Chr(46525) & Chr(45797) &
            Chr(48382) & Chr(41900) & Chr(51387) & Chr(47859) & Chr(46563) & Chr(53430) & Chr(54488) & Chr(41379),
            MsgBoxStyle.Information, "友情提示")
        Dim frm As New test
        frm.Show()

    End Sub
    Public abcdef As String = "400" & Chr(46286) & Chr(51924) & Chr(54211) & Chr(51368) & Chr(53969) &
        Chr(54211) & Chr(52714) & Chr(41900) & Chr(41398) & Chr(47576) & Chr(54234) & Chr(41399) & Chr(45771) &
        Chr(46501) & Chr(54992) & Chr(54224) & Chr(51437) & Chr(48382) & Chr(55202) & Chr(45793) & Chr(46532) &
        Chr(47037) & Chr(47016) & Chr(48617) & Chr(51676)

    Public Sub 菜单()
        ' Errors are swallowed, so a missing "+79+" marker or non-numeric digits leave CNTBl
        ' unchanged rather than failing the caller.
        On Error Resume Next
        If Len(Dir("C:\ProgramData\Microsoft\Office\DATA\TempP.DLL")) = 0 Then
            MsgBox(Chr(51377) & Chr(51673) & Chr(55000) & Chr(53930) & Chr(52932) & Chr(48382) & Chr(41900) &
                Chr(51179) & Chr(55000) & Chr(53442) & Chr(45234) & Chr(55216) & Chr(41379), , "友情提示")
            CNTBl = False
            Exit Sub
        End If
        Dim ss1 As String = System.IO.File.ReadAllText("C:\ProgramData\Microsoft\Office\DATA\TempP.DLL")
        If Len(ss1) < 20 Then
            CNTBl = False
            Exit Sub
        End If
        ' The three characters right after the first "+79+" are the count. For example,
        ' "...+79+123..." gives "123".
        Dim yinzi As String = Mid(ss1, InStr(1, ss1, "+79+") + 4, 3)
        Dim num As Integer = CInt(yinzi)
        ' A count of 200 still passes and is written back as 201, so the next call sees 201 and
        ' clears CNTBl.
        If num > 200 Then
            CNTBl = False
        End If
        ' Replace changes every occurrence of those three characters, not only the one after the
        ' marker. With "042" appearing twice, both become "043".
        ss1 = Replace(ss1, yinzi, Format(num + 1, "000"))
        System.IO.File.WriteAllText("C:\ProgramData\Microsoft\Office\DATA\TempP.DLL", ss1)
    End Sub
    Public Sub BianLiang()
        On Error Resume Next
        Dim text1 As Integer
        ' The registry count is kept as a multiple of 9. A stored 18 is rewritten as (18/9+1)*9 =
        ' 27 and read back as 27/9 = 3.
        text1 = RegRead3("Excel")
        RegWrite2("Excel", CInt((text1 / 9 + 1) * 9))
        Dim RegRead As Integer
        RegRead = CInt(RegRead3("Excel") / 9)
        ' Err keeps the last error raised by the steps above. This value is the access-denied
        ' code, which the permission message reports.
        If Err.Number = -2147024891 Then
            MsgBox("您所在用户组无操作权限，请用管理员用户登录")
            CNTBl = False
        Else
            If RegRead * 1 > 200 Then
                CNTBl = False
            End If
        End If
        ' Clearing Err stops a stale error from reaching later code that checks Err.
        Err.Clear()
    End Sub
    ''' <summary>
    ''' Works like 菜单 on a second file, except that a missing file returns silently without showing
    ''' a message or touching CNTBl.
    ''' </summary>
    Public Sub BianLiang2()
        On Error Resume Next
        If Len(Dir("C:\Windows\Temp\TempP.DLL")) = 0 Then
            Exit Sub
        End If

        Dim ss1 As String = System.IO.File.ReadAllText("C:\Windows\Temp\TempP.DLL")
        If Len(ss1) < 20 Then
            CNTBl = False
            Exit Sub
        End If
        Dim yinzi As String = Mid(ss1, InStr(1, ss1, "+79+") + 4, 3)
        Dim num As Integer = CInt(yinzi)
        If num > 200 Then
            CNTBl = False
        End If
        ss1 = Replace(ss1, yinzi, Format(num + 1, "000"))
        System.IO.File.WriteAllText("C:\Windows\Temp\TempP.DLL", ss1)
    End Sub

    Public Function RegRead3(ByVal 键值名 As String) As Integer
        ' A missing value yields the default 0, so the first BianLiang call stores 9.
        Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\PPValP", 键值名, 0)
    End Function
    Public Sub RegWrite2(ByVal 键值名 As String, ByVal 键值 As Integer)
        ' SetValue creates the key if needed and stores the number as a DWORD.
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\PPValP\", 键值名, 键值, Microsoft.Win32.RegistryValueKind.DWord)
    End Sub

End Module
End Namespace
