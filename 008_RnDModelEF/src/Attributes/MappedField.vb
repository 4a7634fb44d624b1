''' <summary>
''' Marks an entity column that 020's specification merge copies from the source info card or
''' info field to the target one.
''' </summary>
<AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
Public NotInheritable Class MappedField
    Inherits Attribute
End Class
