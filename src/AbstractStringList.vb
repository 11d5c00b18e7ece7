' Keeps strings in order in a StringCollection held in the protected _impl field, so subclasses
' share its storage and only need to inherit. Items can be added, cleared, counted, enumerated, or
' joined into one text block.
Imports System.Collections.Specialized

Public MustInherit Class AbstractStringList
    Protected _impl As New StringCollection
    Public Sub clear()
        _impl.Clear()
    End Sub

    Public Sub Add(ByVal s As String)
        _impl.Add(s)
    End Sub


    Public Function isEmpty() As Boolean
        Return _impl.Count <= 0
    End Function

    Public Function Count() As Integer
        Return _impl.Count
    End Function

    Public Function listAll() As String
        Dim result As String = ""
        Dim item As String
        Dim i As StringEnumerator
        i = _impl.GetEnumerator
        Do While i.MoveNext
            item = i.Current
            ' Every item, the last one included, gets a trailing CR LF, so the items "a" and "b"
            ' give "a", CR LF, "b", CR LF.
            result = result & item & vbCrLf
        Loop
        Return result
    End Function
    Public Function GetEnumerator() As StringEnumerator
        Return _impl.GetEnumerator()
    End Function
End Class
