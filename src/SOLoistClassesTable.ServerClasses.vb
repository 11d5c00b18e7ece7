' Shared string constants holding fully qualified class paths and short class names. The first
' group is taken from TaggedValueFetcher when the shared fields are initialized, so those paths
' follow its settings; the second group is fixed literals. Most entries ending in _NAME hold short
' names, but SOLOIST_ENUMERATION_INSTANCE_CLASS_NAME holds a full path. Every field is Public
' Shared and writable, so any code can replace a value at run time.
Partial Public Class SOLoistClassesTable

    Public Shared I_ATTRIBUTE_VALUE_CLASS_PATH As String = TaggedValueFetcher.AttributeValueInterface
    Public Shared I_ASSOCIATION_END_INSTANCE_CLASS_PATH As String = TaggedValueFetcher.AssociationEndInstanceInterface
    Public Shared SOLOIST_ASSOCIATION_END_INSTANCE_CLASS_PATH As String = TaggedValueFetcher.AssociationEndInstanceImplementation
    Public Shared OBJECT_OF_CLASS_CLASS_PATH As String = TaggedValueFetcher.ObjectOfClassImplementation
    Public Shared SOLOIST_ATTRIBUTE_VALUE_CLASS_PATH As String = TaggedValueFetcher.AttributeValueImplementation
    Public Shared SOLOIST_CREATE_INSTANCE_REQUEST_CLASS_PATH As String = TaggedValueFetcher.SOLoistCreateInstanceRequestImplementation
    Public Shared ACTION_EXECUTION_FAILED_EXCEPTION_CLASS_PATH As String = TaggedValueFetcher.ActionExecutionFailedException

    Public Shared I_ATTRIBUTE_VALUE_CLASS_NAME As String = "IAttributeValue"
    Public Shared SOLOIST_CREATE_INSTANCE_REQUEST_CLASS_NAME As String = "SOLoistCreateInstanceRequest"
    Public Shared SOLOIST_TEXT_CLASS_PATH As String = "rs.prinevik.soloist.server.builtindomains.builtindatatypes.Text"
    Public Shared IOBJECT_ID_CLASS_NAME As String = "IObjectID"
    Public Shared IOBJECT_ID_CLASS_PATH As String = "rs.prinevik.soloist.server.uml.concepts.runtime.IObjectID"
    Public Shared SOLOIST_ENUMERATION_INSTANCE_CLASS_NAME As String = "rs.prinevik.soloist.server.builtindomains.builtindatatypes.InstanceOfEnumeration"

End Class
