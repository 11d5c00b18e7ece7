' Holds string constants that name Java runtime types used by the generated code. Most entries
' come in pairs: a *_CLASS_NAME with the simple name that the generator writes into emitted
' declarations, and a *_CLASS_PATH with the fully qualified path passed to AddToImportList. The
' import is what lets the simple name resolve in the generated file. Some names here appear
' without a path, and the enumeration-instance entry appears only as a path.
Partial Public Class SOLoistClassesTable
    ''' <summary>
    ''' In every pair, the name equals the last segment of its path. Generated code refers to the
    ''' type only by its simple name after importing the path, so changing one side alone breaks the
    ''' output.
    ''' </summary>
    Public Const SOLOIST_OBJECT_ID_CLASS_NAME  As String = "SOLoistObjectID" 
    Public Const SOLOIST_OBJECT_ID_CLASS_PATH  As String = "rs.prinevik.soloist.datamanagers.SOLoistObjectID" 

    Public Const IOBJECT_CLASS_NAME As String = "IObject"
    Public Const IOBJECT_CLASS_PATH As String = "rs.prinevik.soloist.datamanagers.IObject"

    Public Const SOLOIST_OBJECT_FACTORY_CLASS_NAME As String = "SOLoistObjectFactory"
    Public Const SOLOIST_OBJECT_FACTORY_CLASS_PATH As String = "rs.prinevik.soloist.datamanagers.SOLoistObjectFactory"

    Public Const I_OBJECT_MANAGER_CLASS_NAME As String = "IObjectManager"
    Public Const I_OBJECT_MANAGER_CLASS_PATH As String = "rs.prinevik.soloist.datamanagers.IObjectManager"

    ''' <summary>
    ''' getClassExtendsSection writes "ObjectOfClass" as a literal in extends clauses rather than
    ''' reading this constant, so renaming the type means changing both places.
    ''' </summary>
    Public Const OBJECT_OF_CLASS_CLASS_NAME As String = "ObjectOfClass"

    Public Const I_OBJECT_OF_CLASS_CLASS_NAME As String = "IObjectOfClass"
    Public Const I_OBJECT_OF_CLASS_CLASS_PATH As String = "rs.prinevik.soloist.datamanagers.IObjectOfClass"

    Public Const I_ITERATOR_CLASS_NAME  As String = "IIterator" 
    Public Const I_ITERATOR_CLASS_PATH  As String = "rs.prinevik.soloist.datamanagers.IIterator" 

    Public Const SOLOIST_DEFAULT_ITERATOR_CLASS_NAME  As String = "SOLoistDefaultIterator" 
    Public Const SOLOIST_DEFAULT_ITERATOR_CLASS_PATH  As String = "rs.prinevik.soloist.datamanagers.SOLoistDefaultIterator" 

    ''' <summary>
    ''' fillDestructor appends "ActionExecutionFailedException" to the throws list as a literal, so
    ''' this name and that text must stay in step.
    ''' </summary>
    Public Const ACTION_EXECUTION_FAILED_EXCEPTION_CLASS_NAME  As String = "ActionExecutionFailedException" 

    Public Const SOLOIST_EXCEPTION_CLASS_NAME  As String = "SOLoistException" 
    Public Const SOLOIST_EXCEPTION_CLASS_PATH  As String = "rs.prinevik.soloist.exceptions.SOLoistException" 

    Public Const SOLOIST_SIMPLE_EXCEPTION_CLASS_NAME  As String = "SOLoistSimpleException" 
    Public Const SOLOIST_SIMPLE_EXCEPTION_CLASS_PATH  As String = "rs.prinevik.soloist.exceptions.SOLoistSimpleException" 

    ''' <summary>
    ''' fillFields imports the text type's path but writes the bare literal "Text" as the generic
    ''' argument when an attribute has no type, not this constant.
    ''' </summary>
    Public Const SOLOIST_TEXT_CLASS_NAME  As String = "SOLoistText" 

    Public Const I_ASSOCIATION_END_INSTANCE_CLASS_NAME  As String = "IAssociationEndInstance" 

    ''' <summary>
    ''' fillAssocEnds imports this type for every association end whose classes are both persistent.
    ''' </summary>
    Public Const SOLOIST_ASSOCIATION_END_INSTANCE_CLASS_NAME  As String = "SOLoistAssociationEndInstance" 
    
    ''' <summary>
    ''' fillEnumeration imports this path into every generated enumeration file.
    ''' </summary>
    Public Const SOLOIST_ENUMERATION_INSTANCE_CLASS_PATH  As String = "rs.prinevik.soloist.datamanagers.SOLoistEnumerationInstance" 

    Public Const SOLOIST_REQUEST_CLASS_NAME As String = "SOLoistRequest"
    Public Const SOLOIST_REQUEST_CLASS_PATH As String = "rs.prinevik.soloist.sessionadapters.requests.SOLoistRequest"

    ''' <summary>
    ''' The request and response types all live in the sessionadapters requests and responses
    ''' packages rather than datamanagers.
    ''' </summary>
    Public Const SOLOIST_LOAD_INSTANCE_REQUEST_CLASS_NAME  As String = "SOLoistLoadInstanceRequest" 
    Public Const SOLOIST_LOAD_INSTANCE_REQUEST_CLASS_PATH  As String = "rs.prinevik.soloist.sessionadapters.requests.SOLoistLoadInstanceRequest" 

    Public Const SOLOIST_LOAD_EXTEND_REQUEST_CLASS_NAME  As String = "SOLoistLoadExtendRequest" 
    Public Const SOLOIST_LOAD_EXTEND_REQUEST_CLASS_PATH  As String = "rs.prinevik.soloist.sessionadapters.requests.SOLoistLoadExtendRequest" 

    Public Const SOLOIST_DELETE_INSTANCE_REQUEST_CLASS_NAME  As String = "SOLoistDeleteInstanceRequest" 
    Public Const SOLOIST_DELETE_INSTANCE_REQUEST_CLASS_PATH  As String = "rs.prinevik.soloist.sessionadapters.requests.SOLoistDeleteInstanceRequest" 

    Public Const SOLOIST_ACTION_EXECUTION_REQUEST_CLASS_NAME  As String = "SOLoistActionExecutionRequest" 
    Public Const SOLOIST_ACTION_EXECUTION_REQUEST_CLASS_PATH  As String = "rs.prinevik.soloist.sessionadapters.requests.SOLoistActionExecutionRequest" 

    Public Const SOLOIST_RESPONSE_CLASS_NAME  As String = "SOLoistResponse" 
    Public Const SOLOIST_RESPONSE_CLASS_PATH  As String = "rs.prinevik.soloist.sessionadapters.responses.SOLoistResponse" 

    Public Const SOLOIST_LOAD_INSTANCE_RESPONSE_CLASS_NAME  As String = "SOLoistLoadInstanceResponse" 
    Public Const SOLOIST_LOAD_INSTANCE_RESPONSE_CLASS_PATH  As String = "rs.prinevik.soloist.sessionadapters.responses.SOLoistLoadInstanceResponse" 

    ''' <summary>
    ''' The value wrapper types share the datamanagers package with the object, factory and iterator
    ''' types.
    ''' </summary>
    Public Const SOLOIST_BOOLEAN_CLASS_NAME  As String = "SOLoistBoolean" 
    Public Const SOLOIST_BOOLEAN_CLASS_PATH  As String = "rs.prinevik.soloist.datamanagers.SOLoistBoolean" 

    Public Const SOLOIST_STRING_CLASS_NAME  As String = "SOLoistString" 
    Public Const SOLOIST_STRING_CLASS_PATH  As String = "rs.prinevik.soloist.datamanagers.SOLoistString" 

    Public Const SOLOIST_INTEGER_CLASS_NAME  As String = "SOLoistInteger" 
    Public Const SOLOIST_INTEGER_CLASS_PATH  As String = "rs.prinevik.soloist.datamanagers.SOLoistInteger" 

    Public Const SOLOIST_REAL_CLASS_NAME  As String = "SOLoistReal" 
    Public Const SOLOIST_REAL_CLASS_PATH  As String = "rs.prinevik.soloist.datamanagers.SOLoistReal" 

    Public Const SOLOIST_CURRENCY_CLASS_NAME  As String = "SOLoistCurrency" 
    Public Const SOLOIST_CURRENCY_CLASS_PATH  As String = "rs.prinevik.soloist.datamanagers.SOLoistCurrency" 

    ''' <summary>
    ''' fillFields writes "new SOLoistAttributeValue&lt;...&gt;" literally in each field
    ''' initializer, and fillConstructors imports the attribute value path for every class.
    ''' </summary>
    Public Const SOLOIST_ATTRIBUTE_VALUE_CLASS_NAME As String = "SOLoistAttributeValue"

End Class
