''' <summary>
''' Defines the constants used for marking parts of the java code structure that 
''' are not to be touched during consequitive code generation process. 
''' NOTE the letter casing
''' used in the names, this is to stay within conventions of csharp plugins.
''' </summary>
Public Class javaMarkers
    ''' <summary>
    ''' Every tag is ten characters long. The second argument is 0 for file-level markers, 1 for
    ''' class-level ones and 2 for the method body.
    ''' </summary>
    Public Shared FileBegin As New PreserveSectionMarker("___fbeg___", 0)
    Public Shared FileEnd As New PreserveSectionMarker("___fend___", 0)
    Public Shared AfterImport As New PreserveSectionMarker("___impo___", 0)
    Public Shared ClassBegin As New PreserveSectionMarker("___cbeg___", 1)
    Public Shared ClassEnd As New PreserveSectionMarker("___cend___", 1)
    Public Shared [Throws] As New PreserveSectionMarker("___throw__", 1)
    Public Shared Body As New PreserveSectionMarker("___body___", 2)
    Public Shared Additional As New PreserveSectionMarker("___addt___", 1)
End Class
