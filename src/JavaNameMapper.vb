Imports System.Xml

''' <summary>
''' Provides a mapping of model data types to java types.
''' </summary>
Public Class JavaNameMapper

    ''' <summary>
    ''' Contains the mapping of data type names to their values.
    ''' </summary>
    Private Shared mapList As IDictionary(Of String, String)

    Private Shared fullname As String

    ''' <summary>
    ''' Needs load() to have run and the file to hold a DATATYPE whose NAME is "Nothing"; otherwise
    ''' the lookup throws.
    ''' </summary>
    Public Shared Function getDefaultTypeName() As String
        Return mapList("Nothing")
    End Function

    Public Shared Sub load()
        loadMappings()
    End Sub

    Private Shared Function open(ByVal full As String) As XmlDocument
        Dim xm As XmlDocument = New XmlDocument
        ' With no resolver, DTDs or external entities referenced by the file are not fetched.
        xm.XmlResolver = Nothing
        Dim reader As SPFileReader = New SPFileReader(full)
        Try
            xm.LoadXml(reader.ReadToEnd)
        Finally
            reader.Close()
        End Try
        Return xm
    End Function

    Private Shared Sub loadMappings()

        Dim xm As XmlDocument = New XmlDocument
        ' This value is opened as the mapping file itself; no file name is joined to it.
        fullname = PluginConstants.GeneratorDirectory

        xm = open(fullname)

        calcTypeArray(xm, "DATATYPE")


    End Sub

    Private Shared Sub calcTypeArray(ByVal doc As XmlDocument, ByVal listName As String)
        Dim prop As String
        Dim value As String
        Dim node As XmlNode

        ' Each load replaces the whole map. Add throws on a repeated NAME, and a DATATYPE lacking
        ' NAME or VALUE fails with a null reference.
        mapList = New Dictionary(Of String, String)
        Dim classes As XmlNodeList = doc.GetElementsByTagName(listName)

        Dim i As Integer

        For i = 0 To classes.Count - 1
            node = classes.Item(i)
            prop = node.Item("NAME").InnerText
            value = node.Item("VALUE").InnerText
            mapList.Add(prop, value)
        Next

    End Sub


    ''' <summary>
    ''' Verifies type is non collection singular form.
    ''' </summary>
    ''' <param name="type"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function verilfyType(ByVal type As String) As String
        If type Is Nothing Then
            Return type
        End If
        Dim ptn As String
        ' Patterns are tried in this order and the type is cut at the first one found, so
        ' "Integer[0..*]" gives "Integer". A bound not listed, such as "[3]", is left in place.
        For Each ptn In New String() {"[]", "[*]", "[0..*]", "[2..*]", "[0..1]", "[1..1]", "[1]", "[1..*]"}
            Dim ret As Integer = type.IndexOf(ptn)
            If (ret >= 0) Then
                Return type.Substring(0, ret)
            End If
        Next
        Return type
    End Function

    ''' <summary>
    ''' Returns true if the <code>type</code> is type that can be assigned
    ''' in java. There are some types like UndefinedEnumerationProperty 
    ''' that are not assignable
    ''' </summary>
    ''' <param name="type"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function isJavaType(ByVal type As String) As Boolean
        ' Multiplicity is stripped first, so "Integer[*]" matches the key "Integer".
        type = verilfyType(type)
        If type Is Nothing Then
            Return False
        End If
        Return mapList.ContainsKey(type)
    End Function

    ''' <summary>
    ''' Returns the underlying map from which list and other stuff can be obtained
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function getMapList() As IDictionary(Of String, String)
        ' This is the shared dictionary itself; changes made through it affect every later lookup.
        Return mapList
    End Function

    ''' <summary>
    ''' Returns true is the <code>type</code> indicates a collection type. This is based on the multiplicity strings
    ''' i.e. [], [*] etc..
    ''' </summary>
    ''' <param name="type"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function isCollection(ByVal type As String) As Boolean
        If type Is Nothing Then
            Return False
        End If
        Dim ptn As String
        ' "[0..1]", "[1]" and "[1..1]" name a single value, not a collection.
        For Each ptn In New String() {"[]", "[*]", "[0..*]", "[2..*]", "[1..*]"}
            Dim ret As Integer = type.IndexOf(ptn)
            If (ret >= 0) Then
                Return True
            End If
        Next
        Return False
    End Function


    ''' <summary>
    ''' Maps singuralized <code>type</code> to java list. If it is not singular it verifies it.
    ''' </summary>
    ''' <param name="type"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function mapToList(ByVal type As String) As String
        ' A type without multiplicity is wrapped too: "Integer" and "Integer[*]" both give
        ' "List<Integer>". Nothing gives an empty string.
        type = verilfyType(type)
        If type Is Nothing Then
            Return ""
        End If
        Return "List<" + type + ">"
    End Function


End Class
