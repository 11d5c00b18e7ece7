' Custom exception class for fatal errors
Public Class FatalException
    Inherits Exception
    ''' <summary>
    ''' Signals an unrecoverable error; the message is passed through unchanged.
    ''' </summary>
    Public Sub New(ByVal msg As String)
        MyBase.New(msg)
    End Sub
End Class
