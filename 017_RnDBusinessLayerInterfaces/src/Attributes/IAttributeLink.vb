Imports RnD.BusinessLayer.Interfaces.Model
Imports System.Linq.Expressions

Namespace Attributes
    ''' <summary>
    ''' Links attributes to one owning record identified by AU and AU_VERSION; TargetType carries
    ''' the type of the related object.
    ''' </summary>
    Public Interface IAttributeLink
        Property AU As Decimal
        ''' <summary>
        ''' AU_VERSION is nullable, so a link may have no version, while AU is a non-nullable
        ''' Decimal.
        ''' </summary>
        Property AU_VERSION As Decimal?


        ''' <summary>
        ''' Provides the type of the related object
        ''' </summary>
        ''' <value>Instance Type</value>
        ''' <returns>Instance Type</returns>
        Property TargetType As Type

        ''' <summary>
        ''' What to remove is named by the aWhatKey string; per the SetSpecifics remarks, removal is
        ''' handled by activation/deactivation of records, not deletion.
        ''' </summary>
        Sub Remove(aEntity As RnD.Common.IEntity, aWhatKey As String)

        ''' <summary>
        ''' Updates all of attributes at once
        ''' </summary>
        ''' <param name="aNewAttributes">All attributes to be retained</param>
        ''' <param name="aOldAttributes">All attributes to be possibly removed</param>
        ''' <param name="aParentId">Parent id, if in 1:N relation</param>
        Sub Update(aNewAttributes As List(Of AttributeDTO), aOldAttributes As List(Of AttributeDTO), aParentId As Decimal?)


        ''' <summary>
        ''' Sets the specific in which way the properties of the attributes can be processed
        ''' </summary>
        ''' <param name="aWhatAdd">Properties for the entity creation</param>
        ''' <param name="aWhatUpdate">Properties for the entity update (if needed)</param>
        ''' <param name="aWhatRemove">Properties for the deletion (only activation/deactivation)</param>
        ''' <param name="aExpression">Additional expression to be evaluated to recognize the attribute</param>
        ''' <remarks>Remove is managed by activation/deactivation of records</remarks>
        Sub SetSpecifics(aWhatAdd As String, aWhatUpdate As String, aWhatRemove As String, aExpression As Expression)

        ''' <summary>
        ''' Gets the Attribute DTO values for a mapped object type
        ''' </summary>
        ''' <returns>Attributes base information</returns>
        Function GetHeaders(aExpression As Expression) As IQueryable(Of AttributeDTO)

        ''' <summary>
        ''' Loads the value list properties of the defined attributes
        ''' </summary>
        ''' <param name="aAttributes">Attributes to fill the information in</param>
        Sub FillValueList(ByRef aAttributes As IQueryable(Of AttributeDTO))
    End Interface

End Namespace
