' Stand-in for Excel's object model (Microsoft.Office.Interop.Excel), a host program no registry
' serves. Application carries Excel's ProgId, so VB's CreateObject finds it. An in-memory model:
' workbooks of sheets of cells with values and sizes, and pictures pasted from the shared
' clipboard. A workbook opens from and saves to the stand-in's own plain text file.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

Namespace Microsoft.Office.Interop.Excel

    <ProgId("Excel.Application")>
    Public Class Application
        Public Property Visible As Boolean
        Public Property ScreenUpdating As Boolean = True
        Public Property DisplayAlerts As Boolean = True
        Public ReadOnly Property Workbooks As Workbooks
        ''' <summary>What was pasted or chosen last.</summary>
        Public Property Selection As Object

        Public Sub New()
            Workbooks = New Workbooks(Me)
        End Sub

        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return If(Workbooks.Count = 0, Nothing, Workbooks(Workbooks.Count))
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Worksheet
            Get
                Return If(ActiveWorkbook Is Nothing, Nothing, ActiveWorkbook.ActiveSheet)
            End Get
        End Property

        Public ReadOnly Property Cells As Cells
            Get
                Return ActiveSheet.Cells
            End Get
        End Property

        Public Function Columns(ByVal Index As Object) As Range
            Return ActiveSheet.Columns(Index)
        End Function

        Public Sub Quit()
            For Each wb As Workbook In Workbooks.ToList()
                wb.Close(False)
            Next
        End Sub
    End Class

    Public Class Workbooks
        Inherits OfficeCollection(Of Workbook)

        Private ReadOnly _app As Application

        Friend Sub New(ByVal app As Application)
            _app = app
        End Sub

        ''' <summary>A new workbook with one empty sheet.</summary>
        Public Function Add(Optional ByVal Template As Object = Nothing) As Workbook
            Dim wb As New Workbook(_app)
            wb.Worksheets.Add()
            Items.Add(wb)
            Return wb
        End Function

        Public Function Open(ByVal Filename As String) As Workbook
            Dim wb As New Workbook(_app)
            ' Only the stub's own text file opens here: an Excel workbook such as an .xlsx fails
            ' the header check in ReadBody with an IOException, whereas Excel opens it.
            wb.Load(Path.GetFullPath(Filename))
            Items.Add(wb)
            Return wb
        End Function

        Friend Sub Remove(ByVal wb As Workbook)
            Items.Remove(wb)
        End Sub
    End Class

    Public Class Window
        Public Property Visible As Boolean = True
    End Class

    Public Class Workbook
        Private Const Header As String = "STAND-IN WORKBOOK 1"
        Private ReadOnly _app As Application
        Private ReadOnly _window As New Window()
        Private _fullName As String = ""
        Public ReadOnly Property Worksheets As Worksheets

        Friend Sub New(ByVal app As Application)
            _app = app
            Worksheets = New Worksheets(Me)
        End Sub

        Public ReadOnly Property FullName As String
            Get
                Return _fullName
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Worksheet
            Get
                ' This is always the first sheet, whereas in Excel it is the sheet last activated,
                ' and a sheet added by Worksheets.Add becomes the active one.
                Return Worksheets(1)
            End Get
        End Property

        Public Function Windows(ByVal Index As Integer) As Window
            If Index <> 1 Then Throw New ArgumentOutOfRangeException(NameOf(Index))
            Return _window
        End Function

        Friend ReadOnly Property Application As Application
            Get
                Return _app
            End Get
        End Property

        Public Sub SaveAs(ByVal Filename As String, Optional ByVal FileFormat As Object = Nothing)
            _fullName = Path.GetFullPath(Filename)
            Save()
        End Sub

        ''' <summary>
        ''' Only cell values are kept, as text, so after Load every value is a String and widths,
        ''' heights, wrapping and pictures are gone. With no FullName, WriteAllText gets an empty
        ''' path and throws, whereas Excel saves a new workbook under its default name.
        ''' </summary>
        Public Sub Save()
            Dim sb As New StringBuilder()
            sb.AppendLine(Header)
            For Each ws As Worksheet In Worksheets
                sb.AppendLine("SHEET" & vbTab & Persistence.Encode(ws.Name))
                For Each kv In ws.Values.OrderBy(Function(x) x.Key.Item1).ThenBy(Function(x) x.Key.Item2)
                    sb.AppendLine("CELL" & vbTab & kv.Key.Item1 & vbTab & kv.Key.Item2 & vbTab & Persistence.Encode(CStr(kv.Value)))
                Next
            Next
            File.WriteAllText(_fullName, sb.ToString(), Encoding.UTF8)
        End Sub

        Friend Sub Load(ByVal fileName As String)
            Dim ws As Worksheet = Nothing
            For Each line As String In Persistence.ReadBody(fileName, Header)
                Dim f As String() = line.Split(ControlChars.Tab)
                If f(0) = "SHEET" Then
                    ws = Worksheets.Add()
                    ws.Name = Persistence.Decode(f(1))
                ElseIf f(0) = "CELL" Then
                    ws.Values(Tuple.Create(CInt(f(1)), CInt(f(2)))) = Persistence.Decode(f(3))
                End If
            Next
            _fullName = fileName
        End Sub

        ''' <summary>
        ''' Without SaveChanges, unsaved changes are dropped silently, unlike Excel, which asks the
        ''' user when DisplayAlerts is on.
        ''' </summary>
        Public Sub Close(Optional ByVal SaveChanges As Object = Nothing)
            If SaveChanges IsNot Nothing AndAlso CBool(SaveChanges) AndAlso _fullName <> "" Then Save()
            _app.Workbooks.Remove(Me)
        End Sub
    End Class

    Public Class Worksheets
        Inherits OfficeCollection(Of Worksheet)

        Private ReadOnly _book As Workbook

        Friend Sub New(ByVal book As Workbook)
            _book = book
        End Sub

        Default Public Overloads ReadOnly Property Item(ByVal Index As String) As Worksheet
            Get
                Return Items.First(Function(w) w.Name = Index)
            End Get
        End Property

        Public Function Add() As Worksheet
            Dim ws As New Worksheet(_book) With {.Name = "Sheet" & (Items.Count + 1)}
            Items.Add(ws)
            Return ws
        End Function
    End Class

    Public Class Worksheet
        Private ReadOnly _book As Workbook
        Public Property Name As String
        Friend ReadOnly Values As New Dictionary(Of Tuple(Of Integer, Integer), Object)
        Friend ReadOnly ColumnWidths As New Dictionary(Of Integer, Double)
        Friend ReadOnly RowHeights As New Dictionary(Of Integer, Double)
        Friend ReadOnly WrappedColumns As New HashSet(Of Integer)
        ''' <summary>The pictures pasted onto the sheet.</summary>
        Public ReadOnly Property Pictures As New List(Of Picture)

        Friend Sub New(ByVal book As Workbook)
            _book = book
        End Sub

        Public ReadOnly Property Cells As Cells
            Get
                Return New Cells(Me)
            End Get
        End Property

        ''' <summary>Columns by letters, such as "A:Z" or "C".</summary>
        Public Function Columns(ByVal Index As Object) As Range
            Dim parts As String() = CStr(Index).Split(":"c)
            Return New Range(Me, 0, ColumnNumber(parts(0)), ColumnNumber(parts(parts.Length - 1)))
        End Function

        Private Shared Function ColumnNumber(ByVal letters As String) As Integer
            Dim n As Integer = 0
            For Each ch As Char In letters.ToUpperInvariant()
                n = n * 26 + (AscW(ch) - AscW("A"c) + 1)
            Next
            Return n
        End Function

        ''' <summary>Pastes the picture of the shape on the clipboard; it becomes the selection.</summary>
        Public Sub Paste()
            ' Only the first copied item is used, as an imageless picture of its width and height
            ' placed at the sheet's top left, whereas Excel pastes the clipboard's own content at
            ' the selected cell.
            Dim copied As IList = TryCast(OfficeClipboard.Content, IList)
            If copied Is Nothing OrElse copied.Count = 0 Then Throw New InvalidOperationException("The clipboard holds nothing to paste.")
            Dim source As Object = copied(0)
            Dim pic As New Picture() With {.Width = CDbl(CallByName(source, "Width", CallType.Get)), .Height = CDbl(CallByName(source, "Height", CallType.Get))}
            Pictures.Add(pic)
            _book.Application.Selection = pic
        End Sub

        Friend Function ColumnWidth(ByVal column As Integer) As Double
            Return If(ColumnWidths.ContainsKey(column), ColumnWidths(column), 8.43)
        End Function

        Friend Function RowHeight(ByVal row As Integer) As Double
            Return If(RowHeights.ContainsKey(row), RowHeights(row), 15.0)
        End Function
    End Class

    Public Class Cells
        Private ReadOnly _sheet As Worksheet

        Friend Sub New(ByVal sheet As Worksheet)
            _sheet = sheet
        End Sub

        Default Public ReadOnly Property Item(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Range
            Get
                Return New Range(_sheet, RowIndex, ColumnIndex, ColumnIndex)
            End Get
        End Property
    End Class

    ''' <summary>One cell (row &gt; 0) or whole columns (row 0).</summary>
    Public Class Range
        Private Const PointsPerCharacter As Double = 5.25
        Private ReadOnly _sheet As Worksheet
        Private ReadOnly _row As Integer
        Private ReadOnly _firstColumn As Integer
        Private ReadOnly _lastColumn As Integer

        Friend Sub New(ByVal sheet As Worksheet, ByVal row As Integer, ByVal firstColumn As Integer, ByVal lastColumn As Integer)
            _sheet = sheet
            _row = row
            _firstColumn = firstColumn
            _lastColumn = lastColumn
        End Sub

        Private ReadOnly Property Key As Tuple(Of Integer, Integer)
            Get
                Return Tuple.Create(_row, _firstColumn)
            End Get
        End Property

        Public Property Value As Object
            Get
                Dim v As Object = Nothing
                _sheet.Values.TryGetValue(Key, v)
                Return v
            End Get
            Set(ByVal v As Object)
                If v Is Nothing OrElse CStr(v) = "" Then _sheet.Values.Remove(Key) Else _sheet.Values(Key) = v
            End Set
        End Property

        Public ReadOnly Property Text As String
            Get
                Return If(Value Is Nothing, "", CStr(Value))
            End Get
        End Property

        ''' <summary>Points from the sheet's left edge.</summary>
        Public ReadOnly Property Left As Double
            Get
                ' A fixed 5.25 points per character is used, so with default widths column C
                ' starts at 2 × 8.43 × 5.25 = 88.515 points; Excel instead derives the conversion
                ' from the standard font.
                Dim x As Double = 0
                For c As Integer = 1 To _firstColumn - 1
                    x += _sheet.ColumnWidth(c) * PointsPerCharacter
                Next
                Return x
            End Get
        End Property

        Public ReadOnly Property Top As Double
            Get
                Dim y As Double = 0
                For r As Integer = 1 To _row - 1
                    y += _sheet.RowHeight(r)
                Next
                Return y
            End Get
        End Property

        Public Property RowHeight As Double
            Get
                Return _sheet.RowHeight(_row)
            End Get
            Set(ByVal v As Double)
                _sheet.RowHeights(_row) = v
            End Set
        End Property

        ''' <summary>In characters of the standard font, as in Excel.</summary>
        Public Property ColumnWidth As Double
            Get
                Return _sheet.ColumnWidth(_firstColumn)
            End Get
            Set(ByVal v As Double)
                For c As Integer = _firstColumn To _lastColumn
                    _sheet.ColumnWidths(c) = v
                Next
            End Set
        End Property

        ''' <summary>
        ''' Wrapping is stored per column, so setting it on one cell wraps its whole column, whereas
        ''' Excel wraps each cell on its own.
        ''' </summary>
        Public Property WrapText As Boolean
            Get
                Return _sheet.WrappedColumns.Contains(_firstColumn)
            End Get
            Set(ByVal v As Boolean)
                For c As Integer = _firstColumn To _lastColumn
                    If v Then _sheet.WrappedColumns.Add(c) Else _sheet.WrappedColumns.Remove(c)
                Next
            End Set
        End Property
    End Class

    ''' <summary>A picture on a sheet; with its aspect ratio locked, setting one side scales the other.</summary>
    Public Class Picture
        Public Property Left As Double
        Public Property Top As Double
        Public Property LockAspectRatio As Integer
        Private _width As Double
        Private _height As Double

        Public Property Width As Double
            Get
                Return _width
            End Get
            Set(ByVal v As Double)
                If LockAspectRatio <> 0 AndAlso _width > 0 Then _height = _height * v / _width
                _width = v
            End Set
        End Property

        Public Property Height As Double
            Get
                Return _height
            End Get
            Set(ByVal v As Double)
                If LockAspectRatio <> 0 AndAlso _height > 0 Then _width = _width * v / _height
                _height = v
            End Set
        End Property

        ''' <summary>In Excel the selection's ShapeRange holds the picture itself.</summary>
        Public ReadOnly Property ShapeRange As Picture
            Get
                Return Me
            End Get
        End Property
    End Class
End Namespace
