' Reads this plug-in's option values from the StarUML application under one fixed schema ID and
' converts them to Boolean, String or the plug-in's enums. init must run before any getter,
' because every read goes through the shared app field, which is Nothing until then.
Imports StarUML

Public Class ReadOptions
    Private Shared app As IStarUMLApplication
    Private Shared SchemaID As String = "PRINEVIKJavaPlug-In"

    Public Shared Sub init()
        app = New StarUMLApplication
    End Sub

    Public Shared Function ModelOn() As Boolean
        Return getBoolOption("MODEL_CHECK")
    End Function

    Public Shared Function JavaOn() As Boolean
        Return getBoolOption("JAVA_CHECK")
    End Function

    Public Shared Function NameGeneratorOn() As Boolean
        Return getBoolOption("CHANGE_MODEL")
    End Function

    ' i il nome delle option da leggere / legge option come stringa / converto in enum options
    Public Shared Function getBoolOption(ByVal opt As String) As Boolean
        ' Uses Visual Basic conversion rules, so a value CBool cannot convert throws instead of
        ' yielding False.
        Return CBool(app.GetOptionValue(SchemaID, opt))
    End Function

    Public Shared Function getStrOption(ByVal opt As String) As String
        Return (CStr(app.GetOptionValue(SchemaID, opt)))
    End Function

    Public Shared Function getCheckEnumOption(ByVal opt As String) As CheckerOptionsEnum
        Dim i As Integer = CInt(app.GetOptionValue(SchemaID, opt))
        Return optionsIntToCheckEnum(i)
    End Function

    Public Shared Function getNameEnumOption(ByVal opt As String) As NameEnum
        Dim i As Integer = CInt(app.GetOptionValue(SchemaID, opt))
        Return optionsIntToNameEnum(i)
    End Function

    Private Shared Function optionsIntToCheckEnum(ByVal i As Integer) As CheckerOptionsEnum
        ' Stored values 0, 1 and 2 map to error, warning and ignore. Any other number throws
        ' FatalException rather than picking a default.
        If i = 0 Then Return CheckerOptionsEnum.SPError
        If i = 1 Then Return CheckerOptionsEnum.SPWarning
        If i = 2 Then Return CheckerOptionsEnum.SPIgnore
        Throw New FatalException("XML Developer Error.")
    End Function

    Private Shared Function optionsIntToNameEnum(ByVal i As Integer) As NameEnum
        If i = 0 Then Return NameEnum.AutoName
        If i = 1 Then Return NameEnum.NonAutoName
        Throw New FatalException("XML Developer error.")
    End Function
End Class
