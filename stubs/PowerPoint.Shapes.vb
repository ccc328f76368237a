' Stand-in for PowerPoint's shapes (Microsoft.Office.Interop.PowerPoint): text boxes and
' placeholders with text, pictures that hold their image, sounds that name their file, each with
' its place, size and click hyperlink. Part of the host stand-in described in PowerPoint.vb.
Imports System.Drawing
Imports System.IO
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.PowerPoint

    Public Class Shapes
        Inherits OfficeCollection(Of Shape)

        Private ReadOnly _slide As Slide

        Friend Sub New(ByVal slide As Slide)
            _slide = slide
        End Sub

        ''' <summary>A shape by its name.</summary>
        Default Public Overloads ReadOnly Property Item(ByVal Index As String) As Shape
            Get
                For Each sh As Shape In Items
                    If sh.Name = Index Then Return sh
                Next
                Throw New ArgumentException("No shape is named " & Index & ".")
            End Get
        End Property

        Friend Function Append(ByVal sh As Shape) As Shape
            Items.Add(sh)
            Return sh
        End Function

        Friend Sub Remove(ByVal sh As Shape)
            Items.Remove(sh)
        End Sub

        Private Function NewShape(ByVal type As MsoShapeType, ByVal baseName As String, ByVal left As Single, ByVal top As Single, ByVal width As Single, ByVal height As Single) As Shape
            _slide.NextShapeId += 1
            Dim sh As New Shape(_slide, type) With {.Name = baseName & " " & _slide.NextShapeId, .Left = left, .Top = top, .Width = width, .Height = height}
            Return Append(sh)
        End Function

        Friend Function AddPlaceholder(ByVal baseName As String, ByVal left As Single, ByVal top As Single, ByVal width As Single, ByVal height As Single) As Shape
            Return NewShape(MsoShapeType.msoPlaceholder, baseName, left, top, width, height)
        End Function

        Public Function AddTextbox(ByVal Orientation As MsoTextOrientation, ByVal Left As Single, ByVal Top As Single, ByVal Width As Single, ByVal Height As Single) As Shape
            Return NewShape(MsoShapeType.msoTextBox, "文本框", Left, Top, Width, Height)
        End Function

        ''' <summary>A picture from a file; a width or height of -1 takes the picture's own size.</summary>
        Public Function AddPicture(ByVal FileName As String, ByVal LinkToFile As MsoTriState, ByVal SaveWithDocument As MsoTriState, ByVal Left As Single, ByVal Top As Single, Optional ByVal Width As Single = -1, Optional ByVal Height As Single = -1) As Shape
            ' LinkToFile and SaveWithDocument are ignored and the file's bytes are always kept in
            ' the shape, unlike PowerPoint, which links to the file when LinkToFile is msoTrue.
            Dim data As Byte() = File.ReadAllBytes(FileName)
            Dim w As Single, h As Single
            Using ms As New MemoryStream(data), img As Image = Image.FromStream(ms)
                w = img.Width * 72.0F / img.HorizontalResolution
                h = img.Height * 72.0F / img.VerticalResolution
            End Using
            Dim sh As Shape = NewShape(MsoShapeType.msoPicture, "图片", Left, Top, If(Width < 0, w, Width), If(Height < 0, h, Height))
            sh.PictureData = data
            Return sh
        End Function

        ''' <summary>A sound or video from a file, shown as an icon.</summary>
        Public Function AddMediaObject2(ByVal FileName As String, Optional ByVal LinkToFile As MsoTriState = MsoTriState.msoFalse, Optional ByVal SaveWithDocument As MsoTriState = MsoTriState.msoTrue, Optional ByVal Left As Single = 0, Optional ByVal Top As Single = 0, Optional ByVal Width As Single = 48, Optional ByVal Height As Single = 48) As Shape
            ' LinkToFile and SaveWithDocument are ignored and only the file's full path is kept,
            ' never the media itself, whereas PowerPoint embeds the media when SaveWithDocument is
            ' msoTrue.
            If Not File.Exists(FileName) Then Throw New FileNotFoundException("The media file was not found.", FileName)
            Dim sh As Shape = NewShape(MsoShapeType.msoMedia, "媒体", Left, Top, If(Width < 0, 48, Width), If(Height < 0, 48, Height))
            sh.MediaFile = Path.GetFullPath(FileName)
            Return sh
        End Function

        ''' <summary>Pastes the shapes on the clipboard onto this slide.</summary>
        Public Function Paste() As ShapeRange
            ' Only a list of shapes can be pasted: any other clipboard content, such as copied
            ' slides or text, throws, whereas PowerPoint pastes whatever supported content the
            ' clipboard holds.
            Dim copied As List(Of Shape) = TryCast(OfficeClipboard.Content, List(Of Shape))
            If copied Is Nothing Then Throw New InvalidOperationException("The clipboard holds no shapes.")
            Dim pasted As New List(Of Shape)
            For Each sh As Shape In copied
                pasted.Add(Append(sh.CloneInto(_slide)))
            Next
            Return New ShapeRange(pasted)
        End Function
    End Class

    Public Class ShapeRange
        Inherits OfficeCollection(Of Shape)

        Friend Sub New(ByVal items As IEnumerable(Of Shape))
            Me.Items.AddRange(items)
        End Sub
    End Class

    Public Class TextRange
        Friend ReadOnly Shape As Shape

        Friend Sub New(ByVal shape As Shape)
            Me.Shape = shape
        End Sub

        Public Property Text As String
            Get
                Return Shape.Text
            End Get
            Set(ByVal value As String)
                Shape.Text = If(value, "")
            End Set
        End Property

        ''' <summary>Selects this text in the active window.</summary>
        Public Sub [Select]()
            Shape.Slide.Parent.Application.ActiveWindow.Selection.SelectText(Me)
        End Sub
    End Class

    Public Class TextFrame
        Public ReadOnly Property TextRange As TextRange

        Friend Sub New(ByVal shape As Shape)
            TextRange = New TextRange(shape)
        End Sub

        Public ReadOnly Property HasText As MsoTriState
            Get
                Return If(TextRange.Text <> "", MsoTriState.msoTrue, MsoTriState.msoFalse)
            End Get
        End Property
    End Class

    Public Class Hyperlink
        Public Property Address As String = ""
        Public Property SubAddress As String = ""

        Public Sub Delete()
            Address = ""
            SubAddress = ""
        End Sub
    End Class

    Public Class ActionSetting
        Public ReadOnly Property Hyperlink As New Hyperlink()
    End Class

    Public Class ActionSettings
        Private ReadOnly _click As New ActionSetting()
        Private ReadOnly _over As New ActionSetting()

        Default Public ReadOnly Property Item(ByVal Index As PpMouseActivation) As ActionSetting
            Get
                Return If(Index = PpMouseActivation.ppMouseOver, _over, _click)
            End Get
        End Property
    End Class

    Public Class Shape
        Private _slide As Slide
        Public ReadOnly Property Type As MsoShapeType
        Public Property Name As String
        Public Property Left As Single
        Public Property Top As Single
        Public Property Width As Single
        Public Property Height As Single
        Public ReadOnly Property TextFrame As TextFrame
        Public ReadOnly Property ActionSettings As New ActionSettings()
        Friend Text As String = ""
        ''' <summary>The image a picture holds, as read from its file.</summary>
        Friend PictureData As Byte()
        ''' <summary>The file a sound or video plays (a stand-in's own member).</summary>
        Public Property MediaFile As String

        Friend Sub New(ByVal slide As Slide, ByVal type As MsoShapeType)
            _slide = slide
            Me.Type = type
            TextFrame = New TextFrame(Me)
        End Sub

        Public ReadOnly Property Slide As Slide
            Get
                Return _slide
            End Get
        End Property

        Public ReadOnly Property Parent As Slide
            Get
                Return _slide
            End Get
        End Property

        Public ReadOnly Property HasTextFrame As MsoTriState
            Get
                Return If(Type = MsoShapeType.msoPicture OrElse Type = MsoShapeType.msoMedia, MsoTriState.msoFalse, MsoTriState.msoTrue)
            End Get
        End Property

        Public Sub Delete()
            _slide.Shapes.Remove(Me)
        End Sub

        Public Sub [Select]()
            _slide.Parent.Application.ActiveWindow.Selection.SelectShapes(New ShapeRange(New Shape() {Me}))
        End Sub

        Public Sub Copy()
            OfficeClipboard.Content = New List(Of Shape) From {CloneInto(Nothing)}
        End Sub

        ''' <summary>A copy on the same slide, offset a little, as PowerPoint places it.</summary>
        Public Function Duplicate() As ShapeRange
            Dim copy As Shape = CloneInto(_slide)
            _slide.NextShapeId += 1
            copy.Name = Name
            copy.Left += 10
            copy.Top += 10
            Return New ShapeRange(New Shape() {_slide.Shapes.Append(copy)})
        End Function

        Friend Function CloneInto(ByVal target As Slide) As Shape
            Dim copy As New Shape(target, Type) With {.Name = Name, .Left = Left, .Top = Top, .Width = Width, .Height = Height, .Text = Text, .PictureData = PictureData, .MediaFile = MediaFile}
            copy.ActionSettings(PpMouseActivation.ppMouseClick).Hyperlink.Address = ActionSettings(PpMouseActivation.ppMouseClick).Hyperlink.Address
            copy.ActionSettings(PpMouseActivation.ppMouseClick).Hyperlink.SubAddress = ActionSettings(PpMouseActivation.ppMouseClick).Hyperlink.SubAddress
            Return copy
        End Function

        ''' <summary>Draws the shape alone into a picture file of its own size.</summary>
        Public Sub Export(ByVal PathName As String, ByVal Filter As PpShapeFormat, Optional ByVal ScaleWidth As Integer = 0, Optional ByVal ScaleHeight As Integer = 0)
            ' The drawing holds only the picture, a grey ellipse for media and the text in
            ' 18-point black sans serif on white. The shape's own fill, line, font and effects are
            ' not drawn, unlike PowerPoint.
            Dim w As Integer = If(ScaleWidth > 0, ScaleWidth, Math.Max(1, CInt(Width * 4 / 3)))
            Dim h As Integer = If(ScaleHeight > 0, ScaleHeight, Math.Max(1, CInt(Height * 4 / 3)))
            Using bmp As New Bitmap(w, h)
                Using g As Graphics = Graphics.FromImage(bmp)
                    g.Clear(Color.White)
                    g.ScaleTransform(CSng(w / Width), CSng(h / Height))
                    g.TranslateTransform(-Left, -Top)
                    Draw(g)
                End Using
                bmp.Save(PathName, Rendering.FormatOf(Filter.ToString().Replace("ppShapeFormat", "")))
            End Using
        End Sub

        Friend Sub Draw(ByVal g As Graphics)
            Dim box As New RectangleF(Left, Top, Width, Height)
            If PictureData IsNot Nothing Then
                Using ms As New MemoryStream(PictureData), img As Image = Image.FromStream(ms)
                    g.DrawImage(img, box)
                End Using
            ElseIf Type = MsoShapeType.msoMedia Then
                g.FillEllipse(Brushes.Gray, box)
            End If
            If Text <> "" Then
                Using f As New Font(FontFamily.GenericSansSerif, 18, GraphicsUnit.Point)
                    g.DrawString(Text, f, Brushes.Black, box)
                End Using
            End If
        End Sub
    End Class
End Namespace
