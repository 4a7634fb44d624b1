' Entity loaders accept filter parameters per column: context key, string (optionally with an
' entity alias), date, nullable decimal and enum member name. Each handler takes the column name
' first, except the alias overload.
Imports System.Data.OleDb
Imports RnD.Common

Namespace Unilink.EntityLoaders.Filters

Public Interface IEntityLoaderWithLoaders

    Sub HandleContextKeyParameter(ByVal aColumnName As String, ByVal aParameterValue As Object)
    Sub HandleStringParameter(ByVal aColumnName As String, ByVal aParameterValue As Object)
    ''' <summary>
    ''' Overload that qualifies the column with an entity alias.
    ''' </summary>
    Sub HandleStringParameter(ByVal aEntityAlias As String, ByVal aColumnName As String, ByVal aParameterValue As Object)
    Sub HandleDateParameter(ByVal aColumnName As String, ByVal aParameterValue As DateTimeOffset)
    Sub HandleDecimalParameter(ByVal aColumnName As String, ByVal aParameterValue As Decimal?)
    ''' <summary>
    ''' The text names a member of TEnum; the column holds the member's stored code.
    ''' </summary>
    Sub HandleEnumParameter(Of TEnum As Structure)(ByVal aColumnName As String, ByVal aParameterValue As String)
End Interface

''' <summary>
''' Applies a named filter value to an EntityLoaderBase and reports a Boolean; T must be a class
''' implementing IEntity, and the interface is internal to the assembly.
''' </summary>
Friend Interface IFilter(Of T As {Class, IEntity})
    Function Apply(ByVal aEntityLoader As EntityLoaderBase(Of T), ByVal aFilterName As String, ByVal aFilterValue As String) As Boolean
End Interface

End Namespace
