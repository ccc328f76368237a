Namespace PPTJingLing
Partial Class Ribbon1
    Inherits Microsoft.Office.Tools.Ribbon.RibbonBase

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        If (Not (container) Is Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso Not Me.components Is Nothing Then
                Me.components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Tab1 = Me.Factory.CreateRibbonTab()
        Me.Group1 = Me.Factory.CreateRibbonGroup()
        Me.Button1 = Me.Factory.CreateRibbonButton()
        Me.Button2 = Me.Factory.CreateRibbonButton()
        Me.Button3 = Me.Factory.CreateRibbonButton()
        Me.Button4 = Me.Factory.CreateRibbonButton()
        Me.Button5 = Me.Factory.CreateRibbonButton()
        Me.Button6 = Me.Factory.CreateRibbonButton()
        Me.Button20 = Me.Factory.CreateRibbonButton()
        Me.Button7 = Me.Factory.CreateRibbonButton()
        Me.Button8 = Me.Factory.CreateRibbonButton()
        Me.Button9 = Me.Factory.CreateRibbonButton()
        Me.Button16 = Me.Factory.CreateRibbonButton()
        Me.Button15 = Me.Factory.CreateRibbonButton()
        Me.Button18 = Me.Factory.CreateRibbonButton()
        Me.Button19 = Me.Factory.CreateRibbonButton()
        Me.Group2 = Me.Factory.CreateRibbonGroup()
        Me.Button17 = Me.Factory.CreateRibbonButton()
        Me.Button10 = Me.Factory.CreateRibbonButton()
        Me.Button11 = Me.Factory.CreateRibbonButton()
        Me.Button12 = Me.Factory.CreateRibbonButton()
        Me.Button13 = Me.Factory.CreateRibbonButton()
        Me.Group3 = Me.Factory.CreateRibbonGroup()
        Me.Button14 = Me.Factory.CreateRibbonButton()
        Me.Tab1.SuspendLayout()
        Me.Group1.SuspendLayout()
        Me.Group2.SuspendLayout()
        Me.Group3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Tab1
        '
        Me.Tab1.Groups.Add(Me.Group1)
        Me.Tab1.Groups.Add(Me.Group2)
        Me.Tab1.Groups.Add(Me.Group3)
        Me.Tab1.Label = "PPT精灵"
        Me.Tab1.Name = "Tab1"
        Me.Tab1.Position = Me.Factory.RibbonPosition.AfterOfficeId("TabInsert")
        '
        'Group1
        '
        Me.Group1.Items.Add(Me.Button1)
        Me.Group1.Items.Add(Me.Button2)
        Me.Group1.Items.Add(Me.Button3)
        Me.Group1.Items.Add(Me.Button4)
        Me.Group1.Items.Add(Me.Button5)
        Me.Group1.Items.Add(Me.Button6)
        Me.Group1.Items.Add(Me.Button20)
        Me.Group1.Items.Add(Me.Button7)
        Me.Group1.Items.Add(Me.Button8)
        Me.Group1.Items.Add(Me.Button9)
        Me.Group1.Items.Add(Me.Button16)
        Me.Group1.Items.Add(Me.Button15)
        Me.Group1.Items.Add(Me.Button18)
        Me.Group1.Items.Add(Me.Button19)
        Me.Group1.Label = "常用"
        Me.Group1.Name = "Group1"
        '
        'Button1
        '
        Me.Button1.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button1.Label = "图片识别"
        Me.Button1.Name = "Button1"
        Me.Button1.OfficeImageId = "PictureStyle"
        Me.Button1.ShowImage = True
        Me.Button1.SuperTip = "从‘迅捷OCR’诞生伊始，始终专注‘图片识别文字’这一致力深耕的主业，即：着力于图"& _
    "片、扫描件、PDF文档、印刷品等文字图片内容的识别。"
        '
        'Button2
        '
        Me.Button2.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button2.Label = "图片转Word"
        Me.Button2.Name = "Button2"
        Me.Button2.OfficeImageId = "FileConvertToMicrosoftWord"
        Me.Button2.ShowImage = True
        Me.Button2.SuperTip = "为用户提供包括图片（JPG/PNG/BMP/TIF/GIF）、扫描件、PDF文档、印刷品等图片文档"& _
    "转换Word文档的能力，真正实现图片文字编辑的需求。"
        '
        'Button3
        '
        Me.Button3.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button3.Label = "格式整理"
        Me.Button3.Name = "Button3"
        Me.Button3.OfficeImageId = "FormatPainter"
        Me.Button3.ShowImage = True
        Me.Button3.SuperTip = "为您整理不同排版、不同字体、不规则缩进的图片内容，让您无需再花时间调整版式、排"& _
    "列，即可生成格式规整的Word文档。"
        '
        'Button4
        '
        Me.Button4.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button4.Label = "PDF转Word"
        Me.Button4.Name = "Button4"
        Me.Button4.OfficeImageId = "OutlineSaveAsOutlineRtf"
        Me.Button4.ShowImage = True
        Me.Button4.SuperTip = "使用迅捷PDF转换器将PDF秒变Word,保留页眉页脚,支持连续转换PDF至Word。"
        '
        'Button5
        '
        Me.Button5.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button5.Label = "Word转PDF"
        Me.Button5.Name = "Button5"
        Me.Button5.OfficeImageId = "CreateSimpleReportPdfMakerOfficeFemale"
        Me.Button5.ShowImage = True
        Me.Button5.SuperTip = "支持多文件批量文档转换，将您之前收藏的多个word文档批量转换为PDF格式，同样实现"& _
    "一键批量转换，提升您的工作效率！"
        '
        'Button6
        '
        Me.Button6.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button6.Label = "Word转Excel"
        Me.Button6.Name = "Button6"
        Me.Button6.OfficeImageId = "DataExportExcelOnline"
        Me.Button6.ShowImage = True
        Me.Button6.SuperTip = "将Word文档转换为Excel表格，表格内容不改变、样式不改变，操作方便，转换速度快。"
        '
        'Button20
        '
        Me.Button20.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button20.Label = "打包附件"
        Me.Button20.Name = "Button20"
        Me.Button20.OfficeImageId = "DataExportExcelOnline"
        Me.Button20.ScreenTip = "打包附件"
        Me.Button20.ShowImage = True
        Me.Button20.SuperTip = "将演示文件以及附件、超链接进行打包，避免打开或拷贝到其他计算机时放映出错。"
        '
        'Button7
        '
        Me.Button7.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button7.Label = "组件复制"
        Me.Button7.Name = "Button7"
        Me.Button7.OfficeImageId = "NewControl"
        Me.Button7.ShowImage = True
        Me.Button7.SuperTip = "需要制作创意版面，在多组件对齐中，需要一个个去添加、调整，耗时耗力，还不好对"& _
    "齐。有他，只需要设置一下，即可实现一键创建！"
        '
        'Button8
        '
        Me.Button8.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button8.Label = "创意仿制"
        Me.Button8.Name = "Button8"
        Me.Button8.OfficeImageId = "ColorPalette"
        Me.Button8.ShowImage = True
        Me.Button8.SuperTip = "不需要为喜欢的模版去创建新文档，就可以得到同样的版面结构。复制对象，即可实现"& _
    "一键复制创建。"
        '
        'Button9
        '
        Me.Button9.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button9.Label = "文件分割"
        Me.Button9.Name = "Button9"
        Me.Button9.OfficeImageId = "NormalTemplate"
        Me.Button9.ShowImage = True
        Me.Button9.SuperTip = "选定包含分割页码，一键执行，即可将现有文档划分为多个新文档，新文档根据模板不"& _
    "选定，可以实现不变更任何格式页面一键分割。"
        '
        'Button16
        '
        Me.Button16.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button16.Label = "设置/清除超链接"
        Me.Button16.Name = "Button16"
        Me.Button16.OfficeImageId = "InsertHyperlinkQuickInsert"
        Me.Button16.ShowImage = True
        Me.Button16.SuperTip = "根据文本提示，自动添加本地的文件，文件夹，幻灯片，邮件，展示页面到指定位置，提"& _
    "高ppt的交互效果！"
        '
        'Button15
        '
        Me.Button15.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button15.Label = "格式设置"
        Me.Button15.Name = "Button15"
        Me.Button15.OfficeImageId = "PageNumbersMenu"
        Me.Button15.ShowImage = True
        Me.Button15.SuperTip = "台头版权及造字后期，利用对象选择性粘贴以达到大量的快速机械操作，针对的是：对"& _
    "象格式的批量设置、批量造图、批量造字，等等。"
        '
        'Button18
        '
        Me.Button18.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button18.Label = "保存为图片"
        Me.Button18.Name = "Button18"
        Me.Button18.OfficeImageId = "PictureStyle"
        Me.Button18.ScreenTip = "保存为图片"
        Me.Button18.ShowImage = True
        Me.Button18.SuperTip = "保存为图片"
        '
        'Button19
        '
        Me.Button19.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button19.Label = "快速打印"
        Me.Button19.Name = "Button19"
        Me.Button19.OfficeImageId = "PictureStyle"
        Me.Button19.ScreenTip = "快速打印"
        Me.Button19.ShowImage = True
        Me.Button19.SuperTip = "快速打印"
        '
        'Group2
        '
        Me.Group2.Items.Add(Me.Button17)
        Me.Group2.Items.Add(Me.Button10)
        Me.Group2.Items.Add(Me.Button11)
        Me.Group2.Items.Add(Me.Button12)
        Me.Group2.Items.Add(Me.Button13)
        Me.Group2.Label = "声音"
        Me.Group2.Name = "Group2"
        '
        'Button17
        '
        Me.Button17.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button17.Label = "图片配音"
        Me.Button17.Name = "Button17"
        Me.Button17.OfficeImageId = "VisioAddFunnel"
        Me.Button17.ScreenTip = "听图说话"
        Me.Button17.ShowImage = True
        Me.Button17.SuperTip = "为图片配上语音，达到听图说话的神奇效果"
        '
        'Button10
        '
        Me.Button10.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button10.Label = "朗读"
        Me.Button10.Name = "Button10"
        Me.Button10.OfficeImageId = "ReviewSpeech"
        Me.Button10.ShowImage = True
        Me.Button10.SuperTip = "将文本内容转变为语言。您还可以更改语言、语音速度和音调。当光标选择一个文本片"& _
    "段，选择下列之一，将朗读所选文本，若未选择任何文本，将朗读整个文件。还可用于制作语音课"
        '
        'Button11
        '
        Me.Button11.Label = "上一段"
        Me.Button11.Name = "Button11"
        Me.Button11.SuperTip = "将文字按照段落拆分.朗读时朗读至该段落，朗读结束自动停止。"
        '
        'Button12
        '
        Me.Button12.Label = "下一段"
        Me.Button12.Name = "Button12"
        Me.Button12.SuperTip = "将文字按照段落拆分.朗读时朗读至该段落，朗读结束自动停止。"
        '
        'Button13
        '
        Me.Button13.Label = "停止朗读"
        Me.Button13.Name = "Button13"
        Me.Button13.SuperTip = "点击后停止朗读"
        Me.Button13.Tag = ""
        '
        'Group3
        '
        Me.Group3.Items.Add(Me.Button14)
        Me.Group3.Label = "更多"
        Me.Group3.Name = "Group3"
        '
        'Button14
        '
        Me.Button14.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button14.Image = Global.My.Resources.Resources.Image16
        Me.Button14.Label = "更多"
        Me.Button14.Name = "Button14"
        Me.Button14.ShowImage = True
        '
        'Ribbon1
        '
        Me.Name = "Ribbon1"
        Me.RibbonType = "Microsoft.PowerPoint.Presentation"
        Me.Tabs.Add(Me.Tab1)
        Me.Tab1.ResumeLayout(False)
        Me.Tab1.PerformLayout()
        Me.Group1.ResumeLayout(False)
        Me.Group1.PerformLayout()
        Me.Group2.ResumeLayout(False)
        Me.Group2.PerformLayout()
        Me.Group3.ResumeLayout(False)
        Me.Group3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Tab1 As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents Group1 As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents Button1 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Button2 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Button3 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Button4 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Button5 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Button6 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Button7 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Button8 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Group2 As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents Button10 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Button11 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Button12 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Button13 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Group3 As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents Button14 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Button9 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Button15 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Button16 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Button17 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Button18 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Button19 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Button20 As Microsoft.Office.Tools.Ribbon.RibbonButton
End Class
End Namespace
