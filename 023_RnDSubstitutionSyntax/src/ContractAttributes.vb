''' <summary>
''' Marks a parameter that holds a substitution template or the part of it still to evaluate. A
''' contract marker of the property evaluators: PostSharp is a stand-in and weaves nothing, so it
''' checks nothing at run time.
''' </summary>
<AttributeUsage(AttributeTargets.Parameter)>
Friend Class TemplateAttribute
    Inherits Attribute
End Class

''' <summary>
''' Marks a parameter that holds the object (the row) a template is evaluated against. A contract
''' marker like TemplateAttribute.
''' </summary>
<AttributeUsage(AttributeTargets.Parameter)>
Friend Class RowAttribute
    Inherits Attribute
End Class
