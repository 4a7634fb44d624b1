' A change-tracked list of specification components with a read-only layout (type, id, version,
' details) and format. Components are read-only here and change only by adding one at top level,
' adding one under a parent identifier, or removing one by identifier.
Imports RnD.Model.BaseTypes
Imports RnD.Model.Interfaces
Imports RnD.Common.Enums
Imports System.Web.Http.OData.Query.Expressions


Namespace Model

    Public Interface ISpecificationComponentList
        Inherits IHasChangeTracking, IStandardCustomizationObject

        ReadOnly Property LayoutType As LayoutType
        ReadOnly Property Layout As Decimal
        ReadOnly Property LayoutVersion As Decimal
        ReadOnly Property LayoutDetails As IReadOnlyList(Of ILayout)

        ReadOnly Property Format As String

        ReadOnly Property Components As IReadOnlyList(Of ISpecificationComponent)


        Sub AddTopLevelComponent(ByVal aComponentToAdd As ISpecificationComponent)
        ''' <summary>
        ''' The parent is given by a decimal identifier, the same type as a component's Identifier,
        ''' not by its position in the list.
        ''' </summary>
        Sub AddSubComponent(ByVal aParentComponentIdentifier As Decimal, ByVal aComponentToAdd As ISpecificationComponent)
        Sub RemoveComponent(ByVal aIdentifier As Decimal)

    End Interface

End Namespace
