Imports System.IO

Public Class SPFileReader
    ' Class which decouples the IO from the rest of the code
    ' Contains common file reading code for the system
    Public Const ExceptionMsg As String = "SPFileReader: Unable To open file"
    Protected reader As StreamReader
    Protected spstream As FileStream
    Private cleared As Boolean = False

    ''' <summary>
    ''' Any failure other than a missing file surfaces as FatalException.
    ''' </summary>
    Public Sub New(ByVal fullPath As String)
        Dim dirname As String
        'open file and create necessary folder for the file
        'using FatalException, the user will know right away where to look for problems
        Try
            ' A missing folder is created even though the file is only read.
            dirname = Path.GetDirectoryName(fullPath)
            If Not Directory.Exists(dirname) Then
                Directory.CreateDirectory(dirname)
            End If
        Catch ex As Exception
            Throw New FatalException(ex.Message)
        End Try

        'Then, anything to open the file pointer is thrown to the upper layers
        'Final tryout, all exceptions are unrecoverable -> user fix needed
        Try
            dirname = Path.GetDirectoryName(fullPath)
            If Not (Directory.Exists(dirname)) Then
                Directory.CreateDirectory(dirname)
            End If
            spstream = New FileStream(fullPath, FileMode.Open, FileAccess.Read)
            reader = New StreamReader(spstream)
        Catch ex As IO.FileNotFoundException
            Throw ex
        Catch ex2 As Exception
            Throw New FatalException(ex2.Message)
        End Try
    End Sub


    Public Sub New(ByVal path As String, ByVal fileName As String)
        MyClass.New(System.IO.Path.Combine(path, fileName))
    End Sub

    Public Function ReadLine() As String
        Return reader.ReadLine
    End Function
    Public Function ReadToEnd() As String
        Return reader.ReadToEnd
    End Function

    Public Sub Close()
        ' Close can be called repeatedly; only the first call closes the reader and its stream.
        If Not cleared Then
            reader.Close()
            cleared = True
        End If
    End Sub

End Class
