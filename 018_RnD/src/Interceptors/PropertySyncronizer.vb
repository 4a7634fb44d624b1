' Intercepts property reads on objects that implement ISynchronizable; PostSharp applies it to
' each property. When the instance reports DataLayerSyncronizationEnabled, the read first copies
' the entity's current value into the object's DTOs through a mapping action for that property.
' The base call then returns the stored value. Objects that are not ISynchronizable just get the
' base read.
Imports System.Linq.Expressions
Imports PostSharp.Aspects
Imports PostSharp.Extensibility

Namespace Interceptors

<Serializable, MulticastAttributeUsage(MulticastTargets.Property), AttributeUsage(AttributeTargets.Class Or AttributeTargets.Property)>
Public Class PropertySyncronizer
    Inherits LocationInterceptionAspect

    Public Overrides Sub OnGetValue(args As LocationInterceptionArgs)
        Dim lInstance As RnD.Model.BaseTypes.ISynchronizable = TryCast(args.Instance, RnD.Model.BaseTypes.ISynchronizable)
        If lInstance IsNot Nothing Then
            If Not lInstance.DataLayerSyncronizationEnabled Then
                MyBase.OnGetValue(args)
            Else 
                SyncronizeInstances(args)            
            End If
        End If
        MyBase.OnGetValue(args)
    End Sub

    
    Private Sub SyncronizeInstances(args As LocationInterceptionArgs)
        Dim lInstance As RnD.Model.IInternalCustomizationObject = TryCast(args.Instance, RnD.Model.IInternalCustomizationObject)
        If lInstance Is Nothing Then
            Exit Sub
        End If
        Dim lLocation As String = args.LocationName
        Dim lMapToEntities As Action(Of Common.IEntity, Common.Interfaces.IBaseDTO) = lInstance.GetPropertyMapping(lLocation)
        If lMapToEntities Is Nothing OrElse lInstance.Entity Is Nothing Then
            Exit Sub
        End If
        ' The same mapping writes into both the working DTO and the initial DTO, so both match the
        ' entity. Nothing is copied when the property has no mapping or no entity is loaded.
        lMapToEntities(lInstance.Entity, lInstance.InternalDTO)
        lMapToEntities(lInstance.Entity, lInstance.InitialInternalDTO)
    End Sub

End Class
End Namespace
