' Maps a CodeGeneratorType value to a newly built generator over the given javaDomain, so each
' call returns a separate generator instance.
Imports StarUML

'* factory for shightly rewritten code
Class CodeGeneratorFactory
    Public Shared Function createCodeGenerator(ByVal t As CodeGeneratorType, ByVal jDomain As javaDomain) As CodeGenerator
        Select Case t
            Case CodeGeneratorType.JAVA_GENERATOR
                Return New javaCodeGenerator(jDomain)
            Case CodeGeneratorType.SOLoist_GENERATOR
                Return New SOLoistCodeGenerator(jDomain)
            Case CodeGeneratorType.OBJECT_CODE_GENERATOR
                Return New ObjectsCodeGenerator(jDomain)
            Case CodeGeneratorType.OBJECT_SPECIFIC_CODE_GENERATOR
                Return New ObjectsCodeGeneratorSpecific(jDomain)
        End Select
        ' Reached only for a type with no Case above; DoMenuAction catches FatalException and
        ' shows this message to the user.
        Throw New FatalException("Plug in tried to use unsupported code generator")
    End Function
End Class
