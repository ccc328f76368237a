' Stand-in for PowerPoint's object model (Microsoft.Office.Interop.PowerPoint), the host program,
' which no registry serves. A plain in-memory model: presentations of slides of shapes with text,
' pictures, sizes and hyperlinks; windows and their selection. A presentation opens from and saves
' to the stand-in's own plain text file (Persistence.vb), whatever its extension; exporting a slide
' or a shape draws what it holds into a real picture (System.Drawing).
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.PowerPoint

    Public Enum PpSlideLayout
        ppLayoutTitle = 1
        ppLayoutText = 2
        ppLayoutTitleOnly = 11
        ppLayoutBlank = 12
    End Enum

    Public Enum PpSelectionType
        ppSelectionNone = 0
        ppSelectionSlides = 1
        ppSelectionShapes = 2
        ppSelectionText = 3
    End Enum

    Public Enum PpShapeFormat
        ppShapeFormatGIF = 0
        ppShapeFormatJPG = 1
        ppShapeFormatPNG = 2
        ppShapeFormatBMP = 3
    End Enum

    Public Enum PpMouseActivation
        ppMouseClick = 1
        ppMouseOver = 2
    End Enum

    ''' <summary>The host program: its presentations, the active window, its file dialogs.</summary>
    Public Class Application
        Public Property Caption As String = "Microsoft PowerPoint"
        ''' <summary>The folder the host program runs from.</summary>
        Public Property Path As String = AppDomain.CurrentDomain.BaseDirectory
        Public Property Visible As MsoTriState = MsoTriState.msoTrue
        Public ReadOnly Property Presentations As Presentations
        Public Property ActiveWindow As DocumentWindow
        ''' <summary>Addresses handed to the system's browser or shell by FollowHyperlink.</summary>
        Public ReadOnly Property FollowedHyperlinks As New List(Of String)

        Public Sub New()
            Presentations = New Presentations(Me)
        End Sub

        Public ReadOnly Property ActivePresentation As Presentation
            Get
                If ActiveWindow Is Nothing Then Throw New InvalidOperationException("No presentation is open.")
                Return ActiveWindow.Presentation
            End Get
        End Property

        Public Function FileDialog(ByVal Type As MsoFileDialogType) As FileDialog
            Return New FileDialog(Type)
        End Function
    End Class

    Public Class Presentations
        Inherits OfficeCollection(Of Presentation)

        Private ReadOnly _app As Application

        Friend Sub New(ByVal app As Application)
            _app = app
        End Sub

        Public Function Add(Optional ByVal WithWindow As MsoTriState = MsoTriState.msoTrue) As Presentation
            Return Adopt(New Presentation(_app), WithWindow)
        End Function

        ''' <summary>
        ''' The ReadOnly argument is ignored here, so the presentation opens as writable, whereas
        ''' PowerPoint opens it read-only when msoTrue is passed.
        ''' </summary>
        Public Function Open(ByVal FileName As String, Optional ByVal [ReadOnly] As MsoTriState = MsoTriState.msoFalse, Optional ByVal Untitled As MsoTriState = MsoTriState.msoFalse, Optional ByVal WithWindow As MsoTriState = MsoTriState.msoTrue) As Presentation
            Dim full As String = IO.Path.GetFullPath(FileName)
            Dim p As New Presentation(_app)
            Persistence.LoadPresentation(p, full)
            If Untitled = MsoTriState.msoFalse Then p.SetFullName(full)
            Return Adopt(p, WithWindow)
        End Function

        Private Function Adopt(ByVal p As Presentation, ByVal withWindow As MsoTriState) As Presentation
            Items.Add(p)
            If withWindow <> MsoTriState.msoFalse Then p.Windows.Open().Activate()
            Return p
        End Function

        Friend Sub Remove(ByVal p As Presentation)
            Items.Remove(p)
            If _app.ActiveWindow IsNot Nothing AndAlso _app.ActiveWindow.Presentation Is p Then
                _app.ActiveWindow = Nothing
                For i As Integer = Items.Count - 1 To 0 Step -1
                    If Items(i).Windows.Count > 0 Then
                        _app.ActiveWindow = Items(i).Windows(1)
                        Exit For
                    End If
                Next
            End If
        End Sub
    End Class

    Public Class PageSetup
        Public Property SlideWidth As Single = 720
        Public Property SlideHeight As Single = 540
    End Class

    Public Class Presentation
        Private _fullName As String = ""
        Private Shared _untitled As Integer

        Public ReadOnly Property Application As Application
        Public ReadOnly Property Slides As Slides
        Public ReadOnly Property Windows As DocumentWindows
        Public ReadOnly Property PageSetup As New PageSetup()
        Private ReadOnly _title As String

        Friend Sub New(ByVal app As Application)
            Application = app
            Slides = New Slides(Me)
            Windows = New DocumentWindows(Me)
            _untitled += 1
            _title = "演示文稿" & _untitled
        End Sub

        Public ReadOnly Property FullName As String
            Get
                Return If(_fullName = "", _title, _fullName)
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return IO.Path.GetFileName(FullName)
            End Get
        End Property

        ''' <summary>The folder the presentation was saved in; "" before it is saved.</summary>
        Public ReadOnly Property Path As String
            Get
                Return If(_fullName = "", "", IO.Path.GetDirectoryName(_fullName))
            End Get
        End Property

        Friend Sub SetFullName(ByVal value As String)
            _fullName = value
        End Sub

        Public Sub Save()
            If _fullName = "" Then Throw New InvalidOperationException("The presentation has no file yet: use SaveAs.")
            Persistence.SavePresentation(Me, _fullName)
        End Sub

        Public Sub SaveAs(ByVal FileName As String, Optional ByVal FileFormat As Object = Nothing, Optional ByVal EmbedTrueTypeFonts As Object = Nothing)
            _fullName = IO.Path.GetFullPath(FileName)
            Persistence.SavePresentation(Me, _fullName)
        End Sub

        Public Sub SaveCopyAs(ByVal FileName As String)
            Persistence.SavePresentation(Me, IO.Path.GetFullPath(FileName))
        End Sub

        Public Sub Close()
            Windows.CloseAll()
            Application.Presentations.Remove(Me)
        End Sub

        ''' <summary>The host hands the address to the system's browser or shell; the stand-in records it.</summary>
        Public Sub FollowHyperlink(ByVal Address As String, Optional ByVal SubAddress As String = "", Optional ByVal NewWindow As Boolean = False, Optional ByVal AddHistory As Boolean = True, Optional ByVal ExtraInfo As String = "")
            Application.FollowedHyperlinks.Add(Address & If(SubAddress = "", "", "#" & SubAddress))
        End Sub
    End Class

    Public Class DocumentWindows
        Inherits OfficeCollection(Of DocumentWindow)

        Private ReadOnly _presentation As Presentation

        Friend Sub New(ByVal p As Presentation)
            _presentation = p
        End Sub

        Friend Function Open() As DocumentWindow
            Dim w As New DocumentWindow(_presentation)
            Items.Add(w)
            Return w
        End Function

        Friend Sub CloseAll()
            Items.Clear()
        End Sub
    End Class

    Public Class View
        Private ReadOnly _window As DocumentWindow
        Private _slide As Slide

        Friend Sub New(ByVal window As DocumentWindow)
            _window = window
        End Sub

        ''' <summary>The slide shown: the one last selected, else the first.</summary>
        Public ReadOnly Property Slide As Slide
            Get
                Dim slides As Slides = _window.Presentation.Slides
                If _slide IsNot Nothing AndAlso _slide.Parent Is _window.Presentation AndAlso _slide.SlideIndex > 0 Then Return _slide
                Return If(slides.Count > 0, slides(1), Nothing)
            End Get
        End Property

        Public Sub GotoSlide(ByVal Index As Integer)
            _slide = _window.Presentation.Slides(Index)
        End Sub
    End Class

    Public Class DocumentWindow
        Public ReadOnly Property Presentation As Presentation
        Public ReadOnly Property View As View
        Public ReadOnly Property Selection As Selection

        Friend Sub New(ByVal p As Presentation)
            Presentation = p
            View = New View(Me)
            Selection = New Selection()
        End Sub

        Public Sub Activate()
            Presentation.Application.ActiveWindow = Me
        End Sub
    End Class

    Public Class Selection
        Private _shapes As ShapeRange
        Private _text As TextRange

        ''' <summary>
        ''' This stub never reports ppSelectionSlides, because nothing here records a selection of
        ''' slides; in PowerPoint, selecting slides (for example in the slide sorter) gives
        ''' ppSelectionSlides.
        ''' </summary>
        Public ReadOnly Property Type As PpSelectionType
            Get
                If _text IsNot Nothing Then Return PpSelectionType.ppSelectionText
                If _shapes IsNot Nothing Then Return PpSelectionType.ppSelectionShapes
                Return PpSelectionType.ppSelectionNone
            End Get
        End Property

        ''' <summary>The shapes selected, or the shape whose text is selected.</summary>
        Public ReadOnly Property ShapeRange As ShapeRange
            Get
                If _shapes Is Nothing Then Throw New InvalidOperationException("Nothing appropriate is selected.")
                Return _shapes
            End Get
        End Property

        Public ReadOnly Property TextRange As TextRange
            Get
                If _text Is Nothing Then Throw New InvalidOperationException("No text is selected.")
                Return _text
            End Get
        End Property

        Friend Sub SelectShapes(ByVal shapes As ShapeRange)
            _shapes = shapes
            _text = Nothing
        End Sub

        Friend Sub SelectText(ByVal text As TextRange)
            _shapes = New ShapeRange(New Shape() {text.Shape})
            _text = text
        End Sub

        Public Sub Unselect()
            _shapes = Nothing
            _text = Nothing
        End Sub
    End Class

    Public Class Slides
        Inherits OfficeCollection(Of Slide)

        Private ReadOnly _presentation As Presentation

        Friend Sub New(ByVal p As Presentation)
            _presentation = p
        End Sub

        Friend Function IndexOf(ByVal s As Slide) As Integer
            Return Items.IndexOf(s) + 1
        End Function

        ''' <summary>A new slide at Index, with the placeholders its layout holds.</summary>
        Public Function Add(ByVal Index As Integer, ByVal Layout As PpSlideLayout) As Slide
            Dim s As New Slide(_presentation, Layout)
            Dim w As Single = _presentation.PageSetup.SlideWidth, h As Single = _presentation.PageSetup.SlideHeight
            Select Case Layout
                Case PpSlideLayout.ppLayoutTitle
                    s.Shapes.AddPlaceholder("标题", w * 0.1F, h * 0.3F, w * 0.8F, h * 0.2F)
                    s.Shapes.AddPlaceholder("副标题", w * 0.15F, h * 0.55F, w * 0.7F, h * 0.15F)
                Case PpSlideLayout.ppLayoutText
                    s.Shapes.AddPlaceholder("标题", w * 0.1F, h * 0.05F, w * 0.8F, h * 0.15F)
                    s.Shapes.AddPlaceholder("文本占位符", w * 0.1F, h * 0.25F, w * 0.8F, h * 0.65F)
                Case PpSlideLayout.ppLayoutTitleOnly
                    s.Shapes.AddPlaceholder("标题", w * 0.1F, h * 0.05F, w * 0.8F, h * 0.15F)
            End Select
            Insert(Index, s)
            Return s
        End Function

        Friend Sub Insert(ByVal index As Integer, ByVal s As Slide)
            ' The index is clamped into 1..Count+1 here, so an out-of-range index puts the slide
            ' at the start or the end; PowerPoint's Slides.Add raises an error for an index
            ' outside that range.
            Items.Insert(Math.Max(0, Math.Min(index - 1, Items.Count)), s)
        End Sub

        Friend Sub Remove(ByVal s As Slide)
            Items.Remove(s)
        End Sub

        ''' <summary>All slides, or those whose numbers Index gives (one number or an array).</summary>
        Public Function Range(Optional ByVal Index As Object = Nothing) As SlideRange
            Dim picked As New List(Of Slide)
            If Index Is Nothing Then
                picked.AddRange(Items)
            ElseIf TypeOf Index Is Array Then
                For Each i As Object In DirectCast(Index, Array)
                    picked.Add(Item(CInt(i)))
                Next
            Else
                picked.Add(Item(CInt(Index)))
            End If
            Return New SlideRange(picked)
        End Function

        ''' <summary>Pastes the slides on the clipboard after Index (at the end by default).</summary>
        Public Function Paste(Optional ByVal Index As Integer = -1) As SlideRange
            Dim copied As List(Of Slide) = TryCast(OfficeClipboard.Content, List(Of Slide))
            If copied Is Nothing Then Throw New InvalidOperationException("The clipboard holds no slides.")
            Dim at As Integer = If(Index < 0, Items.Count + 1, Index)
            Dim pasted As New List(Of Slide)
            For Each s As Slide In copied
                Dim copy As Slide = s.CloneInto(_presentation)
                Insert(at, copy)
                at += 1
                pasted.Add(copy)
            Next
            Return New SlideRange(pasted)
        End Function
    End Class

    Public Class SlideRange
        Inherits OfficeCollection(Of Slide)

        Friend Sub New(ByVal items As List(Of Slide))
            Me.Items.AddRange(items)
        End Sub

        Public Sub Copy()
            OfficeClipboard.Content = Items.Select(Function(s) s.CloneInto(Nothing)).ToList()
        End Sub
    End Class

    Public Class Slide
        Private _parent As Presentation
        Public ReadOnly Property Layout As PpSlideLayout
        Public ReadOnly Property Shapes As Shapes
        Friend NextShapeId As Integer

        Friend Sub New(ByVal parent As Presentation, ByVal layout As PpSlideLayout)
            _parent = parent
            Me.Layout = layout
            Shapes = New Shapes(Me)
        End Sub

        Public ReadOnly Property Parent As Presentation
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>The slide's number in its presentation, counted from 1; 0 once deleted.</summary>
        Public ReadOnly Property SlideIndex As Integer
            Get
                Return If(_parent Is Nothing, 0, _parent.Slides.IndexOf(Me))
            End Get
        End Property

        ''' <summary>
        ''' This always equals SlideIndex here, unlike PowerPoint, where the slide number is offset
        ''' by the page setup's first slide number.
        ''' </summary>
        Public ReadOnly Property SlideNumber As Integer
            Get
                Return SlideIndex
            End Get
        End Property

        Public Sub Delete()
            If _parent IsNot Nothing Then _parent.Slides.Remove(Me)
        End Sub

        ''' <summary>Shows this slide in the active window.</summary>
        Public Sub [Select]()
            _parent.Application.ActiveWindow.View.GotoSlide(SlideIndex)
        End Sub

        Public Sub Copy()
            OfficeClipboard.Content = New List(Of Slide) From {CloneInto(Nothing)}
        End Sub

        ''' <summary>A copy of the slide right after it.</summary>
        Public Function Duplicate() As SlideRange
            Dim copy As Slide = CloneInto(_parent)
            _parent.Slides.Insert(SlideIndex + 1, copy)
            Return New SlideRange(New List(Of Slide) From {copy})
        End Function

        Friend Function CloneInto(ByVal target As Presentation) As Slide
            Dim copy As New Slide(target, Layout)
            copy.NextShapeId = NextShapeId
            For Each sh As Shape In Shapes
                copy.Shapes.Append(sh.CloneInto(copy))
            Next
            Return copy
        End Function

        ''' <summary>Draws the slide into a picture file; the filter ("PNG", "JPG", "BMP", "GIF") picks the format.</summary>
        Public Sub Export(ByVal FileName As String, ByVal FilterName As String, Optional ByVal ScaleWidth As Integer = 0, Optional ByVal ScaleHeight As Integer = 0)
            Dim ps As PageSetup = If(_parent Is Nothing, New PageSetup(), _parent.PageSetup)
            Dim w As Integer = If(ScaleWidth > 0, ScaleWidth, CInt(ps.SlideWidth * 4 / 3))
            Dim h As Integer = If(ScaleHeight > 0, ScaleHeight, CInt(ps.SlideHeight * 4 / 3))
            Using bmp As New Bitmap(w, h)
                Using g As Graphics = Graphics.FromImage(bmp)
                    g.Clear(Color.White)
                    g.ScaleTransform(CSng(w / ps.SlideWidth), CSng(h / ps.SlideHeight))
                    For Each sh As Shape In Shapes
                        sh.Draw(g)
                    Next
                End Using
                bmp.Save(FileName, Rendering.FormatOf(FilterName))
            End Using
        End Sub
    End Class

    Friend Module Rendering
        Function FormatOf(ByVal filter As String) As ImageFormat
            Select Case UCase(filter)
                Case "JPG", "JPEG"
                    Return ImageFormat.Jpeg
                Case "BMP"
                    Return ImageFormat.Bmp
                Case "GIF"
                    Return ImageFormat.Gif
                ' Here any filter name not listed above exports a PNG; PowerPoint accepts only a
                ' format that has a graphics export filter registered and otherwise fails.
                Case Else
                    Return ImageFormat.Png
            End Select
        End Function
    End Module
End Namespace
