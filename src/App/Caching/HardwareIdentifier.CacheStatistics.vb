Imports System.IO

Namespace App.Caching
Partial Friend NotInheritable Class HardwareIdentifier

    ''' <summary>
    ''' A text document of named entries, each holding named fields in order. Written one line at
    ''' a time: "[name]" opens an entry, ";text" is the comment of the field after it, and
    ''' "name=value" is a field. A value therefore cannot hold a line break, and callers escape
    ''' those before storing.
    ''' </summary>
    Friend NotInheritable Class CacheStatistics

        Private ReadOnly _entries As New HardwareEntryList()

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Reads a document from the stream's current position. The stream is left open.
        ''' </summary>
        Public Sub New(ByVal source As Stream)
            Read(New StreamReader(source))
        End Sub

        Public Sub New(ByVal filePath As String)
            Using reader As New StreamReader(filePath)
                Read(reader)
            End Using
        End Sub

        Friend Function GetEntries() As HardwareEntryList
            Return _entries
        End Function

        ''' <summary>
        ''' The same entries, for looking one up by name.
        ''' </summary>
        Friend ReadOnly Property Sections() As HardwareEntryList
            Get
                Return _entries
            End Get
        End Property

        ''' <summary>
        ''' Writes every entry and flushes the writer, which stays open for the caller.
        ''' </summary>
        Friend Sub Write(ByVal writer As TextWriter)
            For Each entry As HardwareEntry In _entries
                writer.WriteLine("[" & entry.Name & "]")
                For index As Integer = 0 To entry.GetValueCount() - 1
                    Dim field As HardwareValue = entry.GetValue(index)
                    If field.Comment.Length > 0 Then writer.WriteLine(";" & field.Comment)
                    writer.WriteLine(field.Name & "=" & field.GetText())
                Next
                writer.WriteLine()
            Next
            writer.Flush()
        End Sub

        ''' <summary>
        ''' Writes the document to a file, replacing any file already there.
        ''' </summary>
        Friend Sub Save(ByVal filePath As String)
            Using writer As New StreamWriter(filePath, False)
                Write(writer)
            End Using
        End Sub

        ''' <summary>
        ''' Blank lines, and lines before the first entry that are not an entry's name, are
        ''' skipped. A field's name is trimmed; its value is kept as written after the first "=".
        ''' </summary>
        Private Sub Read(ByVal reader As TextReader)
            Dim entry As HardwareEntry = Nothing
            Dim comment As String = ""
            Dim line As String = reader.ReadLine()
            Do While line IsNot Nothing
                Dim text As String = line.Trim()
                If text.StartsWith("[") AndAlso text.EndsWith("]") Then
                    entry = New HardwareEntry(text.Substring(1, text.Length - 2))
                    _entries.Add(entry)
                    comment = ""
                ElseIf text.StartsWith(";") Then
                    comment = text.Substring(1)
                ElseIf entry IsNot Nothing AndAlso line.IndexOf("="c) > 0 Then
                    entry.SetValue(line.Substring(0, line.IndexOf("="c)).Trim(), line.Substring(line.IndexOf("="c) + 1), comment)
                    comment = ""
                End If
                line = reader.ReadLine()
            Loop
        End Sub
    End Class

    ''' <summary>
    ''' The entries of a CacheStatistics document, in the order they were added or read.
    ''' </summary>
    Friend NotInheritable Class HardwareEntryList
        Inherits List(Of HardwareEntry)

        Friend Function GetItem(ByVal index As Integer) As HardwareEntry
            Return Me(index)
        End Function

        ''' <summary>
        ''' The first entry with that exact name, or Nothing when there is none.
        ''' </summary>
        Friend Function GetSection(ByVal name As String) As HardwareEntry
            For Each entry As HardwareEntry In Me
                If entry.Name = name Then Return entry
            Next
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' One named entry of a CacheStatistics document: its fields in order, each with a value and
    ''' a comment.
    ''' </summary>
    Friend NotInheritable Class HardwareEntry

        Private ReadOnly _name As String
        Private ReadOnly _values As New List(Of HardwareValue)

        Public Sub New(ByVal name As String)
            _name = name
        End Sub

        Friend ReadOnly Property Name() As String
            Get
                Return _name
            End Get
        End Property

        ''' <summary>
        ''' Replaces the value and comment of the field with that exact name, or adds the field at
        ''' the end when there is none. Nothing is kept as an empty value or comment.
        ''' </summary>
        Friend Sub SetValue(ByVal name As String, ByVal value As String, ByVal comment As String)
            For Each field As HardwareValue In _values
                If field.Name = name Then
                    field.Text = If(value, "")
                    field.Comment = If(comment, "")
                    Exit Sub
                End If
            Next
            _values.Add(New HardwareValue(name, If(value, ""), If(comment, "")))
        End Sub

        ''' <summary>
        ''' The value of the field with that exact name, or Nothing when there is none.
        ''' </summary>
        Friend Function GetValue(ByVal name As String) As String
            For Each field As HardwareValue In _values
                If field.Name = name Then Return field.Text
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' The field at that position; an index outside 0 to GetValueCount() - 1 throws.
        ''' </summary>
        Friend Function GetValue(ByVal index As Integer) As HardwareValue
            Return _values(index)
        End Function

        Friend Function GetValueCount() As Integer
            Return _values.Count
        End Function
    End Class

    ''' <summary>
    ''' One field of a HardwareEntry.
    ''' </summary>
    Friend NotInheritable Class HardwareValue
        Friend ReadOnly Name As String
        Friend Text As String
        Friend Comment As String

        Friend Sub New(ByVal name As String, ByVal text As String, ByVal comment As String)
            Me.Name = name
            Me.Text = text
            Me.Comment = comment
        End Sub

        Friend Function GetText() As String
            Return Text
        End Function
    End Class

End Class
End Namespace
