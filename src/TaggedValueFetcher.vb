' Gives the transformer typed access to the tagged values of one profile. Domain-wide settings,
' such as the output path, collection types and configuration class names, are read from a model
' stored once through setModel. Association and class settings are read from the element each
' getter receives. Domain-wide lookups go through fetchTaggedValue, which turns any lookup failure
' into a FatalException asking the user to import the profile, while per-element lookups call the
' element directly. setModel must run before any domain-wide getter is used.
Imports StarUML

''' <summary>
''' Reads TorvoRix profile tagged values. Domain-level settings come from the model passed to
''' setModel, and per-element settings come from the element passed in.
''' </summary>
Public Class TaggedValueFetcher
    ''' <summary>
    ''' Shared by every caller and set only through setModel; fetchTaggedValue reads it directly, so
    ''' it must be assigned before the first domain-wide lookup.
    ''' </summary>
    Private Shared starDomain As IUMLModel
    Public Shared Sub setModel(ByVal model As IUMLModel)
        starDomain = model
    End Sub

    ''' <summary>
    ''' Any exception from the lookup is replaced by a FatalException that names the missing tag,
    ''' and the original exception is not attached. This includes the exception raised when no model
    ''' was set.
    ''' </summary>
    Protected Shared Function fetchTaggedValue(ByVal profileName As String, ByVal tagSetName As String, ByVal tagName As String) As String
        Dim result As String = String.Empty
        Try
            result = starDomain.GetTaggedValueAsString(profileName, tagSetName, tagName)
        Catch e As Exception
            Throw New FatalException("Error: Tagged value [" + tagName + "] not found" + vbCrLf + _
                                          "Import TorvoRix profile (Ctrl-F8)")
        End Try

        Return result
    End Function

    ' method that returns the path where the generated source code will be written
    Public Shared Function CodeGenerationPath() As String
        Return fetchTaggedValue("TorvoRix", "DomainTagSet", "CodeGenerationPath")
    End Function

    Public Shared Function JavaOwnerPackage() As String
        ' Returns an empty string without reading any tagged value.
        Return String.Empty
    End Function

    Public Shared Function OrderedSet() As String
        Return fetchTaggedValue("TorvoRix", "DomainCollectionsTagSet", "OrderedSet")
    End Function

    Public Shared Function UnorderedSet() As String
        Return fetchTaggedValue("TorvoRix", "DomainCollectionsTagSet", "UnorderedSet")
    End Function

    Public Shared Function OrderedList() As String
        Return fetchTaggedValue("TorvoRix", "DomainCollectionsTagSet", "OrderedList")
    End Function

    Public Shared Function UnorderedList() As String
        Return fetchTaggedValue("TorvoRix", "DomainCollectionsTagSet", "UnorderedList")
    End Function

    '-------------------------------------

    Public Shared Function End1Unique(ByVal assoc As IUMLAssociation) As Boolean
        ' Read straight from the association rather than through fetchTaggedValue, so a failed
        ' lookup here is not wrapped in a FatalException.
        Return assoc.GetTaggedValueAsBoolean("TorvoRix", "AssociationTagSet", "End1Unique")
    End Function

    Public Shared Function End2Unique(ByVal assoc As IUMLAssociation) As Boolean
        Return assoc.GetTaggedValueAsBoolean("TorvoRix", "AssociationTagSet", "End2Unique")
    End Function

    Public Shared Function End1CollectionName(ByVal assoc As IUMLAssociation) As String
        Return assoc.GetTaggedValueAsString("TorvoRix", "AssociationTagSet", "End1CollectionName")
    End Function

    Public Shared Function End2CollectionName(ByVal assoc As IUMLAssociation) As String
        Return assoc.GetTaggedValueAsString("TorvoRix", "AssociationTagSet", "End2CollectionName")
    End Function

    Public Shared Function Persistence(ByVal classifier As IUMLClassifier) As Persistence
        ' Only an exact match with the transitory constant yields TRANSITORY; any other value, an
        ' empty one included, yields PERSISTENT.
        Dim persistenceValue As String = classifier.GetTaggedValueAsEnum("TorvoRix", "ClassTagSet", "Persistence")
        If (persistenceValue.Equals(PluginConstants.TRANSITORY)) Then
            Return BelraNia.Persistence.TRANSITORY
        Else
            Return BelraNia.Persistence.PERSISTENT
        End If
    End Function

    Public Shared Function AttributeValueInterface() As String
        Return fetchTaggedValue("TorvoRix", "GeneralConfigurationTagSet", "AttributeValueInterface")
    End Function

    Public Shared Function AttributeValueImplementation() As String
        Return fetchTaggedValue("TorvoRix", "GeneralConfigurationTagSet", "AttributeValueImplementation")
    End Function

    Public Shared Function AssociationEndInstanceInterface() As String
        Return fetchTaggedValue("TorvoRix", "GeneralConfigurationTagSet", "AssociationEndInstanceInterface")
    End Function

    Public Shared Function AssociationEndInstanceImplementation() As String
        Return fetchTaggedValue("TorvoRix", "GeneralConfigurationTagSet", "AssociationEndInstanceImplementation")
    End Function

    Public Shared Function ObjectOfClassImplementation() As String
        ' The tag read here is ObjectOfClass, not a tag with the method's own name.
        Return fetchTaggedValue("TorvoRix", "GeneralConfigurationTagSet", "ObjectOfClass")
    End Function

    Public Shared Function SOLoistCreateInstanceRequestImplementation() As String
        Return fetchTaggedValue("TorvoRix", "GeneralConfigurationTagSet", "SOLoistCreateInstanceRequest")
    End Function

    Public Shared Function ActionExecutionFailedException() As String
        Return fetchTaggedValue("TorvoRix", "GeneralConfigurationTagSet", "ActionExecutionFailedException")
    End Function
End Class
