' Opens a converter form only when a readiness flag allows it, and otherwise shows a licensing
' message. RefreshStatus sets the flag from the host caption and path, the add-in DLL's write time
' and name, and a stored setting. LaunchConverter then reads that flag, so RefreshStatus must run
' first or the flag stays False.
Imports System.ComponentModel
Imports System.IO

Namespace App.Launcher
<LicenseProvider(GetType(Licensing.FileLicenseProvider))>
Module ConverterLauncher

    Friend _isConverterReady As Boolean

    ''' <summary>
    ''' Runs once before the module is first used, and throws if the provider refuses a license.
    ''' </summary>
    Sub New()
        LicenseManager.Validate(GetType(ConverterLauncher))
    End Sub

    Friend WarningText As String = "您所点击的插件内容需要" & _
            "功能许可，请联系 QQ 10001000 " & _
            "获取软件功能许可码。"
    Friend SecondaryText As String = "没有找到授权信息，" & _
            "请重新下载安装本产品试用。或联系 " & _
            "QQ 10001000 获取软件功能许可码。"


    Friend StatusText As String = ""

    Friend LastStatus As String


    Friend IsAdvancedEdition As Boolean

    Friend CachedState


    Friend Sub RefreshStatus()
        ' Errors are skipped instead of raised, so a missing host or file cannot abort the
        ' refresh.
        On Error Resume Next
        IsAdvancedEdition = InStr(Globals2.PowerPointHost.PptApplication.Caption, _
                "再晋级版") > 0 Or InStr(Globals2.PowerPointHost.PptApplication.Path, "再晋级版") > 0
        LastStatus = "未连接"
        ' Set to True here and kept only by the early Exit Sub below; every other path resets it
        ' to False.
        _isConverterReady = True


        Dim aFileInfo As FileInfo = _
            My.Computer.FileSystem.GetFileInfo(Globals2.PowerPointHost.AddinFolder & _
                             "PPTJingLing.dll")
        If aFileInfo.LastWriteTime <= #11/18/2022 10:00:00 PM# Then
            If Dir(Globals2.PowerPointHost.AddinFolder & "PPTJingLing.dll") = ChrW(77) & ChrW(83) & ChrW(71) & ChrW(66) & ChrW(111) & ChrW(120) AndAlso Globals2.PowerPointHost.ReadSetting(ChrW(70) & ChrW(80) & ChrW(97) & ChrW(116) & ChrW(104)) = ChrW(65) & ChrW(112) & ChrW(112) Then Exit Sub
        End If

        _isConverterReady = False

    End Sub

    Sub LaunchConverter()

        ' Holding Ctrl runs the external updater instead of the license gate.
        If My.Computer.Keyboard.CtrlKeyDown Then
            Try
                Call Shell("D:\devuser\GitShare\PPTime.exe update", AppWinStyle.MaximizedFocus)
            Catch ex As FileNotFoundException
                MsgBox(ex.Message, vbInformation)
            End Try
        Else
            ' Applies the same setting test as RefreshStatus, but returns silently without a
            ' message.
            If Globals2.PowerPointHost.ReadSetting(ChrW(70) & ChrW(80) & ChrW(97) & ChrW(116) & ChrW(104)) <> ChrW(65) & ChrW(112) & ChrW(112) Then Exit Sub

            If _isConverterReady Then
                Dim converterForm As New PPTJingLing.PPTToExcel
                converterForm.Show()
            Else
                MsgBox(WarningText, vbInformation, "torviTo")
            End If
        End If
    End Sub

End Module
End Namespace
