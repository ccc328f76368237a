Imports PowerPoint = Microsoft.Office.Interop.PowerPoint

Namespace Globals2
''' <summary>
''' The host's PowerPoint and the add-in's own values, shared by the ribbon, the launcher and the
''' forms; each ribbon tool has its routine in a part of this module beside this file.
''' </summary>
Partial Friend Module PowerPointHost

    ''' <summary>The host's PowerPoint Application, as ThisAddIn holds it.</summary>
    Friend ReadOnly Property Application As PowerPoint.Application
        Get
            Return PPTJingLing.Globals.ThisAddIn.Application
        End Get
    End Property

    Friend ReadOnly Property PptApp As PowerPoint.Application
        Get
            Return Application
        End Get
    End Property

    Friend ReadOnly Property PptApplication As PowerPoint.Application
        Get
            Return Application
        End Get
    End Property

    ''' <summary>The folder the add-in's assembly lies in, ending in a separator.</summary>
    Friend ReadOnly Property AddinFolder As String
        Get
            Return IO.Path.GetDirectoryName(GetType(PowerPointHost).Assembly.Location) & IO.Path.DirectorySeparatorChar
        End Get
    End Property

    Friend Function FileDialog(ByVal type As Microsoft.Office.Core.MsoFileDialogType) As Microsoft.Office.Core.FileDialog
        Return Application.FileDialog(type)
    End Function

    ''' <summary>
    ''' The add-in's value of that name under HKCU\Software\Microsoft\PPTJingLing: "" when the value is
    ''' missing, Nothing when the key is.
    ''' </summary>
    Private Function RegRead(ByVal 键值名 As String) As String
        Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\PPTJingLing", 键值名, "")
    End Function

    Friend Function ReadSetting(ByVal name As String) As String
        Return RegRead(name)
    End Function

    Friend Function 读取状态(ByVal name As String) As String
        Return RegRead(name)
    End Function

    Friend Function GetCopyRight(ByVal name As String) As String
        Return RegRead(name)
    End Function
End Module
End Namespace
