Namespace MetaData

    ''' <summary>
    ''' Marks the language members of an entity (LocalizablePropertyNameMapping, LanguageView) that
    ''' are not columns of its table.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class LocalizableMappingsPetaPocoAttribute
        Inherits Attribute
    End Class

End Namespace
