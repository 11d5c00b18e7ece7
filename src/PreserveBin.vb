''' <summary>
''' Collects preserve sections in one shared collection as alternating file name and section text
''' entries. log appends them to the given file, with each even entry as a FILE header line and each
''' odd entry followed by a blank line. It shows a message only if something was collected, then
''' starts an empty collection.
''' </summary>
Public Class PreserveBin
    Private Shared col As New Specialized.StringCollection

    Public Shared Sub add(ByVal fileName As String, ByVal preserveSection As String)
        col.Add(fileName)
        col.Add(preserveSection)
    End Sub

    Public Shared Sub log(ByVal fileName As String)
        Dim i As Integer
        Dim writer As New SPFileWriter(fileName, IO.FileMode.Append)
        For i = 0 To col.Count - 1
            If i Mod 2 = 1 Then
                writer.WriteLine(col.Item(i))
                writer.WriteLine(vbCrLf)
            Else
                writer.WriteLine("FILE: " & col.Item(i))
            End If
        Next
        writer.Close()
        If (col.Count > 0) Then
            MsgBox("Preserve sections of deleted objects added to: " & fileName)
        End If
        ' refresh for another file
        col = New Specialized.StringCollection
    End Sub

End Class
