Imports System.IO
Imports System.Xml

''' <summary>
''' Reads an existing generated file so its hand-written preserve sections, keyed by id, can be put
''' back into regenerated code.
''' </summary>
Public Class Extractor
    ' Class which extracts preserve sections from the code

    Private Class PreservedData
        Public used As Boolean
        Public preservedText As String
        Public Sub New(ByVal text As String)
            used = False
            preservedText = text
        End Sub
    End Class

    ''' <summary>
    ''' Keys are the full ids from the PRINEVIK and LOS tags, in the form classID:marker value.
    ''' </summary>
    Private _preserveList As New Dictionary(Of String, PreservedData)
    Private _fullPath, _fileName As String
    ''' <summary>
    ''' Set to False once the file is found missing; absent sections are then expected and no
    ''' warning is given.
    ''' </summary>
    Private _fileExisted As Boolean = True


    Private Shared Function isPreserveSection(ByVal line As String) As Boolean
        If (isPreserveStart(line)) Then
            Return True
        ElseIf (isPreserveEnd(line)) Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Shared Function isPreserveStart(ByVal line As String) As Boolean
        ' The tag must not start the line, because generated markers begin with a comment prefix.
        Return line.LastIndexOf("-<PRINEVIK ") > 0
    End Function

    Private Shared Function isPreserveEnd(ByVal line As String) As Boolean
        Return line.LastIndexOf("-<LOS ") > 0
    End Function

    ' Creates an empty preserve section.
    Public Function getEmptyPreserveSection(ByVal id As String, ByVal marker As PreserveSectionMarker) As String
        Dim result As String = ""
        Dim preservePrinevikOrEol As String = "// -"
        Dim count As Integer


        ' Each step below the indent adds four spaces in front, and each other step adds four
        ' dashes. Indent 1 gives four spaces, then "// -" and twelve more dashes.
        For count = 0 To 3
            If (count >= marker.indent) Then
                preservePrinevikOrEol = preservePrinevikOrEol & "----"
            Else
                preservePrinevikOrEol = "    " & preservePrinevikOrEol
            End If
        Next
        result = result _
           & preservePrinevikOrEol & "<PRINEVIK id=""" _
           & id & """ />" & vbCrLf
        result = result _
           & preservePrinevikOrEol & "<LOS id=""" _
           & id & """ />"
        Return result
    End Function

    ' Gets the content of a preserve section from its class and preserve section IDs
    ' If the preserve section does not exist, returns the empty preserve section string by a call to getEmptyPreserveSection
    Public Function getSectionByID(ByVal classID As String, ByVal marker As PreserveSectionMarker) As String
        Dim id As String
        Dim preserved As String
        ' This must match the id written by getEmptyPreserveSection, which is classID:value.
        id = classID & ":" & marker.value
        preserved = Nothing
        If _preserveList.ContainsKey(id) Then
            With _preserveList(id)
                preserved = .preservedText
                ' Marking the section used keeps logUnused from sending it to the preserve bin.
                .used = True
            End With
        End If
        If (preserved Is Nothing And _fileExisted) Then
            Logger.Warnings.Add("Preserve section: " & id & " not found in file " & _fileName)
        End If
        If (preserved Is Nothing) Then
            ' return the empty preserve section string
            preserved = getEmptyPreserveSection(id, marker)
        End If
        Return preserved
    End Function

    Protected Function extractFQNameFromImportLine(ByVal importLine As String) As String
        ' Assumes the line starts with import and one space, so "import a.b.C;" gives a.b.C. A
        ' line with no semicolon gives an empty string.
        Dim i1 As Integer = "import".Length + 1
        Dim i2 As Integer = importLine.IndexOf(";")
        If (i2 <= 0) Then
            Return String.Empty
        End If
        Return importLine.Substring(i1, (i2) - i1).Trim
    End Function

    Public Function extractImports() As List(Of String)
        _fileName = Path.GetFileName(_fullPath)

        ' loop through the lines
        Dim sp As SPFileReader
        Dim line As String
        sp = Nothing
        Dim col As New List(Of String)
        'If the file does not exist, we return an empty array of 
        'FQDN names -> no need to throw and exception here. A warning
        'message should be issued instead, if needed.
        'IO Exceptions other than file not found are propagated with
        'out the need to catch them.
        Try
            sp = New SPFileReader(_fullPath)
            line = sp.ReadLine
            Do While (line IsNot Nothing)
                line = line.Trim
                ' Any trimmed line beginning with import counts, wherever it appears in the file.
                If line IsNot Nothing And line.StartsWith("import") Then
                    col.Add(extractFQNameFromImportLine(line))
                End If
                line = sp.ReadLine
            Loop
        Catch ex As System.IO.FileNotFoundException
            ' A missing file gives an empty list, and the flag also silences missing-section
            ' warnings.
            _fileExisted = False
            Return col
        Finally
            If (sp IsNot Nothing) Then
                sp.Close()
            End If
        End Try


        Return col

    End Function

    Public Sub New(ByVal fullPath As String)
        Dim sp As SPFileReader
        Dim preserved As New System.Text.StringBuilder
        Dim line, id As String

        _fullPath = fullPath
        _fileName = Path.GetFileName(fullPath)

        Try
            ' loop through the lines
            sp = New SPFileReader(fullPath)
            Dim insideText As Boolean = False
            Dim doc As New XmlDocument
            ' With no resolver, tag lines cannot make the parser fetch external resources.
            doc.XmlResolver = Nothing
            line = sp.ReadLine
            Do While (line IsNot Nothing)
                If isPreserveSection(line) Then
                    ' The tag is parsed from its first "<"; malformed XML throws XmlException,
                    ' which is not caught here.
                    Dim xmltext As String = line.Substring(line.IndexOf("<"))
                    doc.LoadXml(xmltext)
                    id = doc.FirstChild.Attributes("id").Value
                    If doc.FirstChild.Name = "PRINEVIK" Then
                        insideText = True
                        ' The PRINEVIK and LOS lines stay in the stored text, so a section can be
                        ' pasted back whole.
                        preserved.AppendFormat("{0}" & vbCrLf, line)
                    ElseIf doc.FirstChild.Name = "LOS" Then
                        insideText = False
                        preserved.Append(line)
                        ' When ids repeat, the first section wins.
                        If (Not _preserveList.ContainsKey(id)) Then
                            _preserveList.Add(id, New PreservedData(preserved.ToString))
                        End If
                        ' Resetting the buffer means text outside a PRINEVIK and LOS pair is never
                        ' kept.
                        preserved.Length = 0
                    Else
                        Throw New Exception("Unknown tag name in file: " & fullPath)
                    End If
                ElseIf insideText Then
                    preserved.AppendFormat("{0}" & vbCrLf, line)
                End If
                line = sp.ReadLine
            Loop
            sp.Close()

        Catch ex As System.IO.FileNotFoundException
            _fileExisted = False
        Finally
            If (sp IsNot Nothing) Then sp.Close()
        End Try

    End Sub

    Public Sub logUnused()
        ' Every section not claimed through getSectionByID goes to the preserve bin, so call this
        ' after all lookups.
        With CType(_preserveList.GetEnumerator, IEnumerator(Of KeyValuePair(Of String, PreservedData)))
            .Reset()
            Do While .MoveNext
                With .Current.Value  'PreservedData
                    If Not .used Then
                        Dim p As String = .preservedText
                        PreserveBin.add(_fullPath, p)
                    End If
                End With
            Loop
        End With
    End Sub

End Class
