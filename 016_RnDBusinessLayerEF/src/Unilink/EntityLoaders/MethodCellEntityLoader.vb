' Loads method-cell rows (RndvScMeCell) for one sample. The lookup can also be narrowed by
' parameter group, parameter, their nodes, and by method and method node. The constructor stores
' these keys and registers a unique-key filter and one property filter; unlike the method and
' parameter-group loaders, it adds no IndexFilter. GetEntity turns the sample id and every key
' holding a value into a decimal parameter, then hands over to EntityLoaderBase. The base takes
' the ordering and entity set from the overrides below.
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.Unilink.EntityLoaders.Filters
Imports RnD.BusinessLayer.EF.Unilink.EntityLoaders.Filters.UniqueKey
Imports RnD.Common
Imports RnD.Model.EF

Namespace Unilink.EntityLoaders
<LogAspect()>
Friend Class MethodCellEntityLoader
    Inherits EntityLoaderBase(Of RndvScMeCell)

    Public Sub New(AObjectContext As System.Data.Entity.Core.Objects.ObjectContext, APropertyFilters As Dictionary(Of String, String), aSampleId As Decimal, aParameterGroupId As Decimal?, aParameterGroupNode As Decimal?, aParameterId As Decimal?, aParameterNode As Decimal?, aMethodId As Decimal, aMethodNode As Decimal)
        ' The unique-key filter below is built from the base PropertyFilters property, not
        ' directly from APropertyFilters.
        MyBase.New(AObjectContext, APropertyFilters, Nothing)
        _mSampleId = aSampleId
        _mParameterGroupId = aParameterGroupId
        _mParameterGroupNode = aParameterGroupNode
        _mParameterId = aParameterId
        _mParameterNode = aParameterNode
        _mMethodId = aMethodId
        _mMethodNode = aMethodNode

        UniqueKeyFilterHandlers.Add(New MethodCellUniqueFilter(PropertyFilters))
        PropertyFilterHandlers.Add(New [Property].MethodCellPropertyFilter)
    End Sub

    Friend Overrides Function GetEntity() As RndvScMeCell
        ' The sample id is applied on every call, unlike the optional keys that follow.
        HandleDecimalParameter(Utils.GetLocalizedPropertyName(Of RndvScMeCell, Decimal)(Function(x) x.SC), _mSampleId)
        If _mParameterGroupId IsNot Nothing Then
            ' The parameter-group and parameter column names are taken from RndvScMe properties,
            ' while the sample and method names come from RndvScMeCell.
            HandleDecimalParameter(Utils.GetLocalizedPropertyName(Of RndvScMe, Decimal)(Function(x) x.PG), _mParameterGroupId)
        End If
        If _mParameterGroupNode IsNot Nothing Then
            HandleDecimalParameter(Utils.GetLocalizedPropertyName(Of RndvScMe, Decimal)(Function(x) x.PGNODE), _mParameterGroupNode)
        End If
        If _mParameterId IsNot Nothing Then
            HandleDecimalParameter(Utils.GetLocalizedPropertyName(Of RndvScMe, Decimal)(Function(x) x.PA), _mParameterId)
        End If
        If _mParameterNode IsNot Nothing Then
            HandleDecimalParameter(Utils.GetLocalizedPropertyName(Of RndvScMe, Decimal)(Function(x) x.PANODE), _mParameterNode)
        End If
        ' The constructor takes the method id and node as plain Decimal. These fields therefore
        ' always hold a value, and both parameters are added on every call.
        If _mMethodId IsNot Nothing Then
            HandleDecimalParameter(Utils.GetLocalizedPropertyName(Of RndvScMeCell, Decimal)(Function(x) x.ME), _mMethodId)
        End If
        If _mMethodNode IsNot Nothing Then
            HandleDecimalParameter(Utils.GetLocalizedPropertyName(Of RndvScMeCell, Decimal)(Function(x) x.MENODE), _mMethodNode)
        End If

        Return MyBase.GetEntity()
    End Function

    Protected Overrides ReadOnly Property ObjectName As String
        Get
            Return "MethodCell"
        End Get
    End Property

    Protected Overrides ReadOnly Property OrderByClause As String
        Get
            ' CELLNODE is Decimal? on this type, hence the nullable type argument. The clause
            ' reads entity.<localized CELLNODE name>.
            Return $"entity.{Utils.GetLocalizedPropertyName(Of RndvScMeCell, Decimal?)(Function(x) x.CELLNODE)}"
        End Get
    End Property

    ''' <summary>
    ''' This delegate form must select the same RndvScMeCell set as the expression below.
    ''' </summary>
    Protected Overrides ReadOnly Property MainEntitySelectorFunc As Func(Of RnDConnection, System.Data.Entity.DbSet(Of RndvScMeCell))
        Get
            Return Function(x) x.RndvScMeCell
        End Get
    End Property

    ''' <summary>
    ''' An expression tree can be translated by a query provider, whereas the delegate above can
    ''' only be invoked.
    ''' </summary>
    Protected Overrides ReadOnly Property MainEntitySelectorExpression As System.Linq.Expressions.Expression(Of Func(Of RnDConnection, System.Data.Entity.DbSet(Of RndvScMeCell)))
        Get
            Return Function(x) x.RndvScMeCell
        End Get
    End Property

    ' ReSharper disable InconsistentNaming
    Private ReadOnly _mSampleId As Decimal
    ''' <summary>
    ''' For each nullable key, Nothing skips its parameter in GetEntity.
    ''' </summary>
    Private ReadOnly _mParameterGroupId As System.Nullable(Of Decimal)
    Private ReadOnly _mParameterGroupNode As System.Nullable(Of Decimal)
    Private ReadOnly _mParameterId As System.Nullable(Of Decimal)
    Private ReadOnly _mParameterNode As System.Nullable(Of Decimal)
    Private ReadOnly _mMethodId As System.Nullable(Of Decimal)
    Private ReadOnly _mMethodNode As System.Nullable(Of Decimal)
    ' ReSharper restore InconsistentNaming

End Class
End Namespace
