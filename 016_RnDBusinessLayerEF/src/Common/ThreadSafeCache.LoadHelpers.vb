' Shared helpers for the ThreadSafeCache partial class. They load attribute rows for a parent id
' from the EF views, look up object and info-field entities, load equipment headers, read
' lookup-table values, and test dictionary entries keyed by ParameterStub against a given
' parameter. Every helper takes an RnDConnection from its caller and does not create or dispose
' one. The attribute loaders run their query at once through ToList, so the list they return no
' longer depends on the context. The matchers let callers find an entry by field values instead of
' by the dictionary's own key lookup.
Imports System.Collections.Concurrent
Imports System.Data.Entity
Imports System.Runtime.InteropServices
Imports AutoMapper
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Interfaces.Hierarchy
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Common
Partial Public NotInheritable Class ThreadSafeCache

#Region " PRIVATE "

#Region " GETTERS "

    ''' <summary>
    ''' Keeps rows whose SC column equals aParentId. AsNoTracking keeps the rows out of the
    ''' context's change tracker, and ToList runs the query here, so a parent with no rows gives an
    ''' empty list, not Nothing.
    ''' </summary>
    Private Shared Function LoadScAuAttributes(ByVal aContext As RnDConnection, ByVal aParentId As Decimal) As IEnumerable(Of IAttributeEntity)
        Return aContext.RndvScAu.Where(Function(x) x.SC = aParentId).AsNoTracking.ToList()
    End Function

    Private Shared Function LoadScPgAuAttributes(ByVal aContext As RnDConnection, ByVal aParentId As Decimal) As IEnumerable(Of IAttributeEntity)
        Return aContext.RndvScPgAu.Where(Function(x) x.SC = aParentId).AsNoTracking.ToList()
    End Function

    Private Shared Function LoadScPaAuAttributes(ByVal aContext As RnDConnection, ByVal aParentId As Decimal) As IEnumerable(Of IAttributeEntity)
        Return aContext.RndvScPaAu.Where(Function(x) x.SC = aParentId).AsNoTracking.ToList()
    End Function

    Private Shared Function LoadScMeAuAttributes(ByVal aContext As RnDConnection, ByVal aParentId As Decimal) As IEnumerable(Of IAttributeEntity)
        Return aContext.RndvScMeAu.Where(Function(x) x.SC = aParentId).AsNoTracking.ToList()
    End Function

    Private Shared Function LoadScIcAuAttributes(ByVal aContext As RnDConnection, ByVal aParentId As Decimal) As IEnumerable(Of IAttributeEntity)
        Return aContext.RndvScIcAu.Where(Function(x) x.SC = aParentId).AsNoTracking.ToList()
    End Function

    ''' <summary>
    ''' Same pattern as the SC loaders, but the filter is on the WP column.
    ''' </summary>
    Private Shared Function LoadWpAuAttributes(ByVal aContext As RnDConnection, ByVal aParentId As Decimal) As IEnumerable(Of IAttributeEntity)
        Return aContext.RndvWpAu.Where(Function(x) x.WP = aParentId).AsNoTracking.ToList()
    End Function

    ''' <summary>
    ''' Same pattern, but the filter is on the PC column.
    ''' </summary>
    Private Shared Function LoadPcAuAttributes(ByVal aContext As RnDConnection, ByVal aParentId As Decimal) As IEnumerable(Of IAttributeEntity)
        Return aContext.RndvPcAu.Where(Function(x) x.PC = aParentId).AsNoTracking.ToList()
    End Function

#End Region

#Region " FACTORY CALLS "

    ''' <summary>
    ''' The ObjectType value is not used directly; the string that GetDescription returns for it is
    ''' the value passed to the FindFast lookup on RndvObjects.
    ''' </summary>
    Private Shared Function FindObject(ByVal aContext As RnDConnection, ByVal ot As ObjectType) As RndvObjects
        Return aContext.RndvObjects.FindFast(aContext, ot.GetDescription)
    End Function

    ''' <summary>
    ''' The entity is found by both the DTO's ID and its ObjectVersion, so a DTO whose version
    ''' differs from the stored one will not resolve to that row.
    ''' </summary>
    Private Shared Function GetInfoFieldEntity(ByVal aContext As RnDConnection, ByVal ifDTO As InfoFieldDTO) As RndvIe
        Return aContext.RndvIe.FindFast(aContext, ifDTO.ID, ifDTO.ObjectVersion)
    End Function

    ''' <summary>
    ''' The equipment factory returns only the header, and AutoMapper copies it into a new
    ''' EquipmentFullDTO. What the full DTO holds beyond the header depends on the mapping
    ''' configuration.
    ''' </summary>
    Private Shared Function LoadEquipmentFull(ByVal aFactory As BusinessObjectFactory, ByVal aEquipmentId As Decimal, ByVal aEquipmentVersion As Decimal) As EquipmentFullDTO
        Return Mapper.Map(Of EquipmentHeaderDTO, EquipmentFullDTO)(aFactory.Equipment.GetHeader(aEquipmentId, aEquipmentVersion))
    End Function

#End Region

#Region " LU HELPERS "

    ''' <summary>
    ''' Picks the row whose LU name and STRING_VAL both match and projects NUM_VAL. No match gives
    ''' Nothing. When several rows match, FirstOrDefault takes whichever row the database returns
    ''' first, because the query has no ordering.
    ''' </summary>
    Private Shared Function GetLuNumValue(ByVal aContext As RnDConnection, ByVal aLuName As String, ByVal aValue As String) As Double?
        Return aContext.RndvLu.Where(Function(lU) lU.LU = aLuName AndAlso lU.STRING_VAL = aValue).[Select](Function(lU) lU.NUM_VAL).FirstOrDefault()
    End Function

    Private Shared Function GetLcVersion(ByVal aContext As RnDConnection, ByVal aLcValue As Decimal?) As Decimal
        ' Only rows with ACTIVE equal to 1 are considered. SingleOrDefault throws
        ' InvalidOperationException if more than one active row exists for the same LC value, and
        ' yields the default when none exists.
        Dim result = (From lC In aContext.RndvLc
                      Where lC.LC = aLcValue AndAlso CInt(lC.ACTIVE) = 1
                      Select lC.VERSION).SingleOrDefault()
        Return result
    End Function

#End Region

#Region " MATCHERS "

    ''' <summary>
    ''' Reads .Value on ParameterGroup, ParameterDefinition, ParameterDefinitionVersion and
    ''' ParameterProfileVersion, so these must hold a value on both the key and aParameter. Context
    ''' and the five context keys are compared with =. AndAlso stops at the first field that
    ''' differs.
    ''' </summary>
    Private Shared Function MatchesParameterKey(ByVal x As KeyValuePair(Of ParameterStub, List(Of ParameterProfileParameterDefinitionAttributeStub)), ByVal aParameter As ParameterStub) As Boolean
        Return x.Key.ParameterGroup.Value = aParameter.ParameterGroup.Value AndAlso
               x.Key.ParameterDefinition.Value = aParameter.ParameterDefinition.Value AndAlso
               x.Key.ParameterDefinitionVersion.Value = aParameter.ParameterDefinitionVersion.Value AndAlso
               x.Key.ParameterProfileVersion.Value = aParameter.ParameterProfileVersion.Value AndAlso
               x.Key.Context = aParameter.Context AndAlso
               x.Key.ContextKey1 = aParameter.ContextKey1 AndAlso
               x.Key.ContextKey2 = aParameter.ContextKey2 AndAlso
               x.Key.ContextKey3 = aParameter.ContextKey3 AndAlso
               x.Key.ContextKey4 = aParameter.ContextKey4 AndAlso
               x.Key.ContextKey5 = aParameter.ContextKey5
    End Function

    ''' <summary>
    ''' Applies exactly the same ten comparisons as MatchesParameterKey, here for entries of the
    ''' parameter-definition-attribute dictionary.
    ''' </summary>
    Private Shared Function MatchesParameterKeyChecked(ByVal x As KeyValuePair(Of ParameterStub, List(Of ParameterProfileParameterDefinitionAttributeStub)), ByVal aParameter As ParameterStub) As Boolean
        Return x.Key.ParameterGroup.Value = aParameter.ParameterGroup.Value AndAlso
               x.Key.ParameterDefinition.Value = aParameter.ParameterDefinition.Value AndAlso
               x.Key.ParameterDefinitionVersion.Value = aParameter.ParameterDefinitionVersion.Value AndAlso
               x.Key.ParameterProfileVersion.Value = aParameter.ParameterProfileVersion.Value AndAlso
               x.Key.Context = aParameter.Context AndAlso
               x.Key.ContextKey1 = aParameter.ContextKey1 AndAlso
               x.Key.ContextKey2 = aParameter.ContextKey2 AndAlso
               x.Key.ContextKey3 = aParameter.ContextKey3 AndAlso
               x.Key.ContextKey4 = aParameter.ContextKey4 AndAlso
               x.Key.ContextKey5 = aParameter.ContextKey5
    End Function

    ''' <summary>
    ''' Compares with Equals instead of =, called on the key's field. The one exception is
    ''' ParameterDefinitionVersion, whose .Value is read on both sides, so it must be set on both.
    ''' The entries here hold ParameterAttributesStub lists rather than definition-attribute lists.
    ''' </summary>
    Private Shared Function MatchesAttributeKey(ByVal x As KeyValuePair(Of ParameterStub, List(Of ParameterAttributesStub)), ByVal aParameter As ParameterStub) As Boolean
        Return x.Key.ParameterGroup.Equals(aParameter.ParameterGroup) AndAlso
               x.Key.ParameterDefinition.Equals(aParameter.ParameterDefinition) AndAlso
               x.Key.ParameterDefinitionVersion.Value.Equals(aParameter.ParameterDefinitionVersion.Value) AndAlso
               x.Key.ParameterProfileVersion.Equals(aParameter.ParameterProfileVersion) AndAlso
               x.Key.Context.Equals(aParameter.Context) AndAlso
               x.Key.ContextKey1.Equals(aParameter.ContextKey1) AndAlso
               x.Key.ContextKey2.Equals(aParameter.ContextKey2) AndAlso
               x.Key.ContextKey3.Equals(aParameter.ContextKey3) AndAlso
               x.Key.ContextKey4.Equals(aParameter.ContextKey4) AndAlso
               x.Key.ContextKey5.Equals(aParameter.ContextKey5)
    End Function

    ''' <summary>
    ''' Performs the same Equals-based comparison as MatchesAttributeKey, field for field.
    ''' </summary>
    Private Shared Function MatchesAttributeKeyChecked(ByVal x As KeyValuePair(Of ParameterStub, List(Of ParameterAttributesStub)), ByVal aParameter As ParameterStub) As Boolean
        Return x.Key.ParameterGroup.Equals(aParameter.ParameterGroup) AndAlso
               x.Key.ParameterDefinition.Equals(aParameter.ParameterDefinition) AndAlso
               x.Key.ParameterDefinitionVersion.Value.Equals(aParameter.ParameterDefinitionVersion.Value) AndAlso
               x.Key.ParameterProfileVersion.Equals(aParameter.ParameterProfileVersion) AndAlso
               x.Key.Context.Equals(aParameter.Context) AndAlso
               x.Key.ContextKey1.Equals(aParameter.ContextKey1) AndAlso
               x.Key.ContextKey2.Equals(aParameter.ContextKey2) AndAlso
               x.Key.ContextKey3.Equals(aParameter.ContextKey3) AndAlso
               x.Key.ContextKey4.Equals(aParameter.ContextKey4) AndAlso
               x.Key.ContextKey5.Equals(aParameter.ContextKey5)
    End Function

#End Region

#End Region

End Class
End Namespace
