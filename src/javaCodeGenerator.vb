''' <summary>
''' Passes the domain to CodeGenerator and adds no behaviour of its own.
''' </summary>
Public Class javaCodeGenerator
    Inherits CodeGenerator
    Public Sub New(ByVal s As javaDomain)
        MyBase.New(s)
    End Sub

End Class
