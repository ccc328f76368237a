' Part of the Office host stand-in (stubs/): what the host's collections share. As in Office they
' are counted and indexed from 1; enumerating walks a copy, so a loop may delete as it goes.
Public MustInherit Class OfficeCollection(Of T)
    Implements IEnumerable(Of T)

    Friend ReadOnly Items As New List(Of T)

    Public ReadOnly Property Count As Integer
        Get
            Return Items.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As T
        Get
            Return Items(Index - 1)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        Return Items.ToList().GetEnumerator()
    End Function

    Private Function GetEnumeratorOfObjects() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
End Class
