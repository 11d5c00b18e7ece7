Imports System.IO

Public Class SPFileWriter
    ' Class which decouples the IO from the rest of the code
    ' Contains common file I/O code for the system
    Public Const ExceptionMsg As String = "SPFileWriter: Unable To write file"
    Protected writer As StreamWriter
    Protected spstream As FileStream
    Private cleared As Boolean = False

    ''' <summary>
    ''' The default mode Create truncates an existing file; pass Append to add to it. Every failure
    ''' becomes FatalException.
    ''' </summary>
    Public Sub New(ByVal fullPath As String, Optional ByVal mode As FileMode = FileMode.Create)

        Try
            ' open file and create necessary folder for the file
            Dim dirname As String = Path.GetDirectoryName(fullPath)
            'Only create a new directory if there is any directory embedded in fullPath
            If dirname.Length > 0 Then
                If Not Directory.Exists(dirname) Then
                    Directory.CreateDirectory(dirname)
                End If
            End If
            spstream = New FileStream(fullPath, mode)
            writer = New StreamWriter(spstream)
        Catch ex As Exception
            Throw New FatalException(ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' This overload always overwrites the file.
    ''' </summary>
    Public Sub New(ByVal path As String, ByVal fileName As String)
        MyClass.New(System.IO.Path.Combine(path, fileName), FileMode.Create)
    End Sub

    Public Sub WriteLine(ByVal data As String)
        writer.WriteLine(data)
    End Sub

    Public Sub Close()
        ' Flush runs before Close; calls after the first do nothing.
        If Not cleared Then
            writer.Flush()
            writer.Close()
            cleared = True
        End If
    End Sub

End Class
