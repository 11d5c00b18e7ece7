Public Enum CheckerOptionsEnum
    SPError = 0     'cause to throw an exception
    SPWarning = 1   'print a warning in the messages window
    SPIgnore = 2    'Do not print the message
End Enum
'
' make types for different generators
'
Public Enum CodeGeneratorType
    ''' <summary>
    ''' Members take implicit values 0 to 3 in declaration order, so reordering changes them.
    ''' </summary>
    JAVA_GENERATOR
    SOLoist_GENERATOR
    OBJECT_CODE_GENERATOR
    OBJECT_SPECIFIC_CODE_GENERATOR
End Enum
'
' When we modify an object type "Classifier" the autoName
' option is always set to "True".  This allows the code
' to decide when we can setName.  In other words, a "Class"
' can have AutoName set to "False" but the metamodel tells
' us that Name Setting in Java is not allowed or wanted.
'
Public Enum NameEnum
    AutoName
    NonAutoName
End Enum

''' <summary>
''' Backed by UInt32 with values starting at 1, so zero is not a defined member.
''' </summary>
Public Enum Persistence As UInt32
    TRANSITORY = 1  'aka "Temporary"
    PERSISTENT = 2
End Enum

''' <summary>
''' The action ids that StarUML passes to DoMenuAction for the add-in's menu items.
''' </summary>
Public Enum TorvoRixAddinMenuActionsEnum
    mnuCheckAndGenerateJava
    mnuGenerateJava
    mnuCheck
    mnuCopyInheritedMethods
    mnuAutoNaming
    mnuShowGuid
    mnuHelp
    mnuGenerateLOISCode
    mnuGenerateObjects
    mnuGenerateObjectsSpecific
End Enum
