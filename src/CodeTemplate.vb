' Reads every embedded resource whose name ends in "spt" into a shared table once, keyed by the
' last dotted segment before the extension. Each instance copies one template's text, collects
' macro and expansion pairs with add, and applies them when ToString is called. Replace can also
' be called directly. A macro that is absent from the text only logs a warning.
Imports System.IO
Imports System.Reflection

Public Class CodeTemplate
    Private Shared _resourceNamesList As String()
    ''' <summary>
    ''' Shared by all instances and filled only by the shared constructor, so SortedList.Add throws
    ''' if two resources reduce to the same template name.
    ''' </summary>
    Private Shared _templateTable As New SortedList(Of String, String)
    Private _code As String
    Private _templateName As String
    Private _symbols As SortedList(Of String, String)

    Shared Sub New()
        Dim resourceName As String
        Dim _assembly As System.Reflection.Assembly = _
           [Assembly].GetExecutingAssembly()

        ' Gets all manifests resources

        _resourceNamesList = _assembly.GetManifestResourceNames()
        Dim sr As StreamReader
        Dim templateName As String
        Dim iPoint As Integer
        For Each resourceName In _resourceNamesList
            'Compare resource whith filter desired template extension
            If resourceName.EndsWith("spt") Then

                ' Open the resource for reading
                sr = New StreamReader(_assembly.GetManifestResourceStream(resourceName))
                ' For a resource named "App.Templates.Class.spt", this gives
                ' "App.Templates.Class", and the next two lines keep the text after its last dot,
                ' "Class".
                templateName = resourceName.Substring(0, resourceName.LastIndexOf("."))
                iPoint = templateName.LastIndexOf(".")
                templateName = templateName.Substring(iPoint + 1, templateName.Length - iPoint - 1)
                _templateTable.Add(templateName, sr.ReadToEnd)
                sr.Close()

            End If
        Next
    End Sub

    Public Sub New(ByVal templateName As String)
        'Init output buffer
        If Not _templateTable.ContainsKey(templateName) Then
            Throw New FatalException("Resource Template " & templateName & "does not exist")
        End If
        _code = _templateTable(templateName)
        _templateName = templateName
        _symbols = New SortedList(Of String, String)
    End Sub

    Public Overrides Function ToString() As String
        ' Pending pairs are applied here and then cleared, so calling ToString again returns the
        ' same text without replacing anything a second time.
        processSymbols()
        Return _code
    End Function

    Public Sub Replace(ByVal macro As String, ByVal expansion As String)
        If (_code.IndexOf(macro) < 0) Then
            Logger.Warnings.Add("Macro " & macro & " not found in template " & _templateName)
        Else
            _code = _code.Replace(macro, expansion)
        End If
    End Sub

    ' Everything is added at the end - do not replace because not always all
    ' macros will be used!!!
    Public Sub add(ByVal key As String, ByVal value As String)
        ' SortedList.Add throws on a duplicate key, so each macro can be added only once before
        ' the next ToString.
        _symbols.Add(key, value)
    End Sub

    Private Sub processSymbols()
        Dim i As IEnumerator(Of KeyValuePair(Of String, String))
        i = _symbols.GetEnumerator
        Dim currentKey As KeyValuePair(Of String, String)


        ' Pairs are applied in sorted key order, and each replacement works on text already
        ' changed by earlier ones, so an expansion that contains a later key will itself be
        ' replaced.
        Do While i.MoveNext
            currentKey = i.Current

            ' Replaces the macros with the symbols
            Replace(currentKey.Key, currentKey.Value)
        Loop

        _symbols.Clear()


    End Sub

End Class
