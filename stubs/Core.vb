' Stand-in for Office's shared library (Microsoft.Office.Core), which no registry serves: the
' tri-state and ribbon enums, shape types, and the file dialog. The dialog shows nothing: it answers
' with the paths the host queued for it, and as a cancel when none are queued.
Namespace Microsoft.Office.Core

    Public Enum MsoTriState
        msoTrue = -1
        msoFalse = 0
        msoCTrue = 1
    End Enum

    Public Enum RibbonControlSize
        RibbonControlSizeRegular = 0
        RibbonControlSizeLarge = 1
    End Enum

    Public Enum MsoFileDialogType
        msoFileDialogOpen = 1
        msoFileDialogSaveAs = 2
        msoFileDialogFilePicker = 3
        msoFileDialogFolderPicker = 4
    End Enum

    Public Enum MsoShapeType
        msoAutoShape = 1
        msoPicture = 13
        msoPlaceholder = 14
        msoMedia = 16
        msoTextBox = 17
    End Enum

    Public Enum MsoTextOrientation
        msoTextOrientationHorizontal = 1
    End Enum

    Public Class FileDialogFilter
        Public ReadOnly Property Description As String
        Public ReadOnly Property Extensions As String

        Friend Sub New(ByVal description As String, ByVal extensions As String)
            Me.Description = description
            Me.Extensions = extensions
        End Sub
    End Class

    Public Class FileDialogFilters
        Implements IEnumerable

        Private ReadOnly _items As New List(Of FileDialogFilter)

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Public Sub Clear()
            _items.Clear()
        End Sub

        ''' <summary>
        ''' Position is ignored and each filter goes to the end of the list, unlike Office, which
        ''' inserts the filter at that position.
        ''' </summary>
        Public Function Add(ByVal Description As String, ByVal Extensions As String, Optional ByVal Position As Object = Nothing) As FileDialogFilter
            Dim filter As New FileDialogFilter(Description, Extensions)
            _items.Add(filter)
            Return filter
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

    ''' <summary>The chosen paths, counted from 1 as in Office.</summary>
    Public Class FileDialogSelectedItems
        Implements IEnumerable

        Private ReadOnly _items As New List(Of String)

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As String
            Get
                Return _items(Index - 1)
            End Get
        End Property

        Friend Sub Fill(ByVal paths As IEnumerable(Of String))
            _items.Clear()
            _items.AddRange(paths)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

    Public Class FileDialog
        Private Shared ReadOnly _answers As New Queue(Of String())

        Public ReadOnly Property DialogType As MsoFileDialogType
        Public Property AllowMultiSelect As Boolean
        Public Property ButtonName As String
        Public Property Title As String
        Public Property InitialFileName As String
        Public ReadOnly Property Filters As New FileDialogFilters()
        Public ReadOnly Property SelectedItems As New FileDialogSelectedItems()

        Public Sub New(ByVal type As MsoFileDialogType)
            DialogType = type
        End Sub

        ''' <summary>The host queues what the next dialog shown answers: the paths chosen.</summary>
        Public Shared Sub QueueAnswer(ByVal ParamArray paths As String())
            _answers.Enqueue(paths)
        End Sub

        Public Shared Sub ClearAnswers()
            _answers.Clear()
        End Sub

        ''' <summary>-1 with the queued paths chosen; 0, a cancel, when nothing is queued.</summary>
        Public Function Show() As Integer
            If _answers.Count = 0 Then
                SelectedItems.Fill(New String() {})
                Return 0
            End If
            ' All the queued paths come back as chosen, even several when AllowMultiSelect is
            ' False or ones the filters would exclude, unlike Office, where the user can pick only
            ' what those settings allow.
            Dim paths As String() = _answers.Dequeue()
            SelectedItems.Fill(paths)
            Return -1
        End Function
    End Class
End Namespace
