' Stand-in for Word's object model (Microsoft.Office.Interop.Word), a host program no registry
' serves. Application carries Word's ProgId, so VB's CreateObject finds it. An in-memory model:
' documents of paragraphs (text and font) and tables of cells. A document opens from and saves to
' the stand-in's own plain text file whatever the extension or format asked for: it converts
' nothing itself (a "PDF" it saves opens again as a document).
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

Namespace Microsoft.Office.Interop.Word

    Public Enum WdSaveFormat
        wdFormatDocument = 0
        wdFormatDocumentDefault = 16
        wdFormatPDF = 17
    End Enum

    <ProgId("Word.Application")>
    Public Class Application
        Public Property Visible As Boolean
        Public Property DisplayAlerts As Integer
        Public ReadOnly Property Documents As Documents

        Public Sub New()
            Documents = New Documents(Me)
        End Sub

        Public ReadOnly Property ActiveDocument As Document
            Get
                If Documents.Count = 0 Then Throw New InvalidOperationException("No document is open.")
                Return Documents(Documents.Count)
            End Get
        End Property

        Public Sub Quit(Optional ByVal SaveChanges As Object = Nothing)
            For Each d As Document In Documents.ToList()
                d.Close()
            Next
        End Sub
    End Class

    Public Class Documents
        Inherits OfficeCollection(Of Document)

        Private ReadOnly _app As Application

        Friend Sub New(ByVal app As Application)
            _app = app
        End Sub

        Public Function Add(Optional ByVal Template As Object = Nothing) As Document
            Dim d As New Document(_app)
            Items.Add(d)
            Return d
        End Function

        Public Function Open(ByVal FileName As Object, Optional ByVal ConfirmConversions As Object = Nothing, Optional ByVal [ReadOnly] As Object = Nothing) As Document
            Dim d As New Document(_app)
            d.Load(Path.GetFullPath(CStr(FileName)))
            Items.Add(d)
            Return d
        End Function

        Friend Sub Remove(ByVal d As Document)
            Items.Remove(d)
        End Sub
    End Class

    Public Class Font
        Private ReadOnly _paragraphs As IEnumerable(Of Paragraph)

        Friend Sub New(ByVal paragraphs As IEnumerable(Of Paragraph))
            _paragraphs = paragraphs
        End Sub

        ''' <summary>The font of the range: "" when its paragraphs differ.</summary>
        Public Property Name As String
            Get
                Dim names = _paragraphs.Select(Function(p) p.FontName).Distinct().ToList()
                Return If(names.Count = 1, names(0), "")
            End Get
            Set(ByVal value As String)
                For Each p As Paragraph In _paragraphs
                    p.FontName = value
                Next
            End Set
        End Property
    End Class

    ''' <summary>A stretch of a document: the whole text, one paragraph, or one table cell.</summary>
    Public Class Range
        Private ReadOnly _doc As Document
        Private ReadOnly _paragraph As Paragraph
        Private ReadOnly _cell As Cell

        Friend Sub New(ByVal doc As Document, ByVal paragraph As Paragraph, ByVal cell As Cell)
            _doc = doc
            _paragraph = paragraph
            _cell = cell
        End Sub

        ''' <summary>As in Word: a paragraph's text ends in a paragraph mark, a cell's in a mark and Chr(7).</summary>
        Public Property Text As String
            Get
                If _cell IsNot Nothing Then Return _cell.Value & vbCr & Chr(7)
                If _paragraph IsNot Nothing Then Return _paragraph.Text & vbCr
                Return String.Concat(_doc.Paragraphs.Items.Select(Function(p) p.Text & vbCr))
            End Get
            Set(ByVal value As String)
                If _cell IsNot Nothing Then
                    _cell.Value = value.TrimEnd(Chr(7), ControlChars.Cr)
                ElseIf _paragraph IsNot Nothing Then
                    _paragraph.Text = value.TrimEnd(ControlChars.Cr)
                Else
                    _doc.Paragraphs.Items.Clear()
                    InsertAfter(value)
                End If
            End Set
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(If(_paragraph Is Nothing, _doc.Paragraphs.Items.ToList(), New List(Of Paragraph) From {_paragraph}))
            End Get
        End Property

        ''' <summary>Adds text at the end of the document; each paragraph mark in it starts a new paragraph.</summary>
        Public Sub InsertAfter(ByVal Text As String)
            Dim pieces As String() = Text.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Split(ControlChars.Cr)
            Dim list As List(Of Paragraph) = _doc.Paragraphs.Items
            For i As Integer = 0 To pieces.Length - 1
                If i = 0 AndAlso list.Count > 0 AndAlso Not list(list.Count - 1).Closed Then
                    list(list.Count - 1).Text &= pieces(0)
                ElseIf i > 0 OrElse pieces(0) <> "" OrElse pieces.Length = 1 Then
                    list.Add(New Paragraph(_doc) With {.Text = pieces(i)})
                End If
                If i < pieces.Length - 1 Then list(list.Count - 1).Closed = True
            Next
        End Sub

        Public Sub InsertParagraphAfter()
            If _doc.Paragraphs.Items.Count = 0 Then _doc.Paragraphs.Items.Add(New Paragraph(_doc))
            _doc.Paragraphs.Items(_doc.Paragraphs.Items.Count - 1).Closed = True
        End Sub
    End Class

    Public Class Paragraph
        Private ReadOnly _doc As Document
        Friend Text As String = ""
        Friend FontName As String = "宋体"
        ''' <summary>True once a paragraph mark ends it, so further text starts a new paragraph.</summary>
        Friend Closed As Boolean

        Friend Sub New(ByVal doc As Document)
            _doc = doc
        End Sub

        Public ReadOnly Property Range As Range
            Get
                Return New Range(_doc, Me, Nothing)
            End Get
        End Property
    End Class

    Public Class Paragraphs
        Inherits OfficeCollection(Of Paragraph)

        Private ReadOnly _doc As Document

        Friend Sub New(ByVal doc As Document)
            _doc = doc
        End Sub



        Public Function Add() As Paragraph
            Dim p As New Paragraph(_doc)
            Items.Add(p)
            Return p
        End Function
    End Class

    Public Class Cell
        Private ReadOnly _doc As Document
        Friend Value As String = ""

        Friend Sub New(ByVal doc As Document)
            _doc = doc
        End Sub

        Public ReadOnly Property Range As Range
            Get
                Return New Range(_doc, Nothing, Me)
            End Get
        End Property
    End Class

    Public Class CountOf
        Public ReadOnly Property Count As Integer

        Friend Sub New(ByVal count As Integer)
            Me.Count = count
        End Sub
    End Class

    Public Class Table
        Friend ReadOnly Cells As Cell(,)

        Friend Sub New(ByVal doc As Document, ByVal rows As Integer, ByVal columns As Integer)
            ReDim Cells(rows - 1, columns - 1)
            For r As Integer = 0 To rows - 1
                For c As Integer = 0 To columns - 1
                    Cells(r, c) = New Cell(doc)
                Next
            Next
        End Sub

        Public ReadOnly Property Rows As CountOf
            Get
                Return New CountOf(Cells.GetLength(0))
            End Get
        End Property

        Public ReadOnly Property Columns As CountOf
            Get
                Return New CountOf(Cells.GetLength(1))
            End Get
        End Property

        Public Function Cell(ByVal Row As Integer, ByVal Column As Integer) As Cell
            Return Cells(Row - 1, Column - 1)
        End Function
    End Class

    Public Class Tables
        Inherits OfficeCollection(Of Table)

        Private ReadOnly _doc As Document

        Friend Sub New(ByVal doc As Document)
            _doc = doc
        End Sub



        ''' <summary>A new empty table at the end of the document.</summary>
        Public Function Add(ByVal Range As Range, ByVal NumRows As Integer, ByVal NumColumns As Integer) As Table
            Dim t As New Table(_doc, NumRows, NumColumns)
            Items.Add(t)
            Return t
        End Function
    End Class

    Public Class Document
        Private Const Header As String = "STAND-IN DOCUMENT 1"
        Private ReadOnly _app As Application
        Private _fullName As String = ""
        Public ReadOnly Property Paragraphs As Paragraphs
        Public ReadOnly Property Tables As Tables

        Friend Sub New(ByVal app As Application)
            _app = app
            Paragraphs = New Paragraphs(Me)
            Tables = New Tables(Me)
        End Sub

        Public ReadOnly Property FullName As String
            Get
                Return _fullName
            End Get
        End Property

        Public ReadOnly Property Content As Range
            Get
                Return New Range(Me, Nothing, Nothing)
            End Get
        End Property

        Public Sub SaveAs2(ByVal FileName As Object, Optional ByVal FileFormat As Object = Nothing)
            _fullName = Path.GetFullPath(CStr(FileName))
            Save()
        End Sub

        Public Sub SaveAs(ByVal FileName As Object, Optional ByVal FileFormat As Object = Nothing)
            SaveAs2(FileName, FileFormat)
        End Sub

        Public Sub Save()
            Dim sb As New StringBuilder()
            sb.AppendLine(Header)
            For Each p As Paragraph In Paragraphs.Items
                sb.AppendLine("P" & vbTab & Persistence.Encode(p.FontName) & vbTab & Persistence.Encode(p.Text))
            Next
            For Each t As Table In Tables.Items
                sb.Append("T" & vbTab & t.Rows.Count & vbTab & t.Columns.Count)
                For Each c As Cell In t.Cells
                    sb.Append(vbTab & Persistence.Encode(c.Value))
                Next
                sb.AppendLine()
            Next
            File.WriteAllText(_fullName, sb.ToString(), Encoding.UTF8)
        End Sub

        Friend Sub Load(ByVal fileName As String)
            For Each line As String In Persistence.ReadBody(fileName, Header)
                Dim f As String() = line.Split(ControlChars.Tab)
                If f(0) = "P" Then
                    Paragraphs.Items.Add(New Paragraph(Me) With {.FontName = Persistence.Decode(f(1)), .Text = Persistence.Decode(f(2)), .Closed = True})
                ElseIf f(0) = "T" Then
                    Dim t As New Table(Me, CInt(f(1)), CInt(f(2)))
                    Dim i As Integer = 3
                    For r As Integer = 0 To CInt(f(1)) - 1
                        For c As Integer = 0 To CInt(f(2)) - 1
                            t.Cells(r, c).Value = Persistence.Decode(f(i))
                            i += 1
                        Next
                    Next
                    Tables.Items.Add(t)
                End If
            Next
            _fullName = fileName
        End Sub

        Public Sub Close(Optional ByVal SaveChanges As Object = Nothing)
            _app.Documents.Remove(Me)
        End Sub
    End Class
End Namespace
