' Loads method rows (RndvScMe) for one sample, optionally narrowed by parameter group, parameter
' and their nodes. The constructor stores the keys and registers a unique-key filter, a method
' property filter and an index filter. GetEntity turns the sample id, plus each optional key that
' is set, into decimal parameters before delegating to EntityLoaderBase. The base uses the
' ordering and entity-set overrides below.
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.Unilink.EntityLoaders.Filters
Imports RnD.BusinessLayer.EF.Unilink.EntityLoaders.Filters.UniqueKey
Imports RnD.Common
Imports RnD.Model.EF

Namespace Unilink.EntityLoaders
<LogAspect()>
Friend Class MethodEntityLoader
    Inherits EntityLoaderBase(Of RndvScMe)

    Public Sub New(AObjectContext As System.Data.Entity.Core.Objects.ObjectContext, APropertyFilters As Dictionary(Of String, String), aSampleId As Decimal, aParameterGroupId As Decimal?, aParameterGroupNode As Decimal?, aParameterId As Decimal?, aParameterNode As Decimal?)
        ' Nothing is passed as the third base argument, and the sample is handled as an ordinary
        ' parameter in GetEntity.
        MyBase.New(AObjectContext, APropertyFilters, Nothing)
        _mSampleId = aSampleId
        _mParameterGroupId = aParameterGroupId
        _mParameterGroupNode = aParameterGroupNode
        _mParameterId = aParameterId
        _mParameterNode = aParameterNode

        ' This filter reads the base PropertyFilters property, which is available once MyBase.New
        ' has returned.
        UniqueKeyFilterHandlers.Add(New MethodUniqueKeyFilter(PropertyFilters))
        PropertyFilterHandlers.Add(New [Property].MethodPropertyFilter)
        PropertyFilterHandlers.Add(New [Property].IndexFilter(Of RndvScMe))
    End Sub

    Friend Overrides Function GetEntity() As RndvScMe
        ' The sample id is the one key applied unconditionally.
        HandleDecimalParameter(Utils.GetLocalizedPropertyName(Of RndvScMe, Decimal)(Function(x) x.SC), _mSampleId)
        ' For example, a parameter-group id of 5 with no node adds only the PG parameter with
        ' value 5, and PGNODE is left unfiltered.
        If _mParameterGroupId IsNot Nothing Then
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

        Return MyBase.GetEntity()
    End Function

    Protected Overrides ReadOnly Property ObjectName As String
        Get
            Return "Method"
        End Get
    End Property

    Protected Overrides ReadOnly Property OrderByClause As String
        Get
            ' Methods come back ordered by MENODE, in the form entity.<localized name>.
            Return $"entity.{Utils.GetLocalizedPropertyName(Of RndvScMe, Decimal)(Function(x) x.MENODE)}"
        End Get
    End Property

    ''' <summary>
    ''' Keep this delegate consistent with the expression form below.
    ''' </summary>
    Protected Overrides ReadOnly Property MainEntitySelectorFunc As Func(Of RnDConnection, System.Data.Entity.DbSet(Of RndvScMe))
        Get
            Return Function(x) x.RndvScMe
        End Get
    End Property

    ''' <summary>
    ''' This is the expression-tree version of the same selector, usable by a query provider.
    ''' </summary>
    Protected Overrides ReadOnly Property MainEntitySelectorExpression As System.Linq.Expressions.Expression(Of Func(Of RnDConnection, System.Data.Entity.DbSet(Of RndvScMe)))
        Get
            Return Function(x) x.RndvScMe
        End Get
    End Property

    ' ReSharper disable InconsistentNaming
    Private ReadOnly _mSampleId As Decimal
    ''' <summary>
    ''' Nothing in any of these fields skips that column in GetEntity.
    ''' </summary>
    Private ReadOnly _mParameterGroupId As System.Nullable(Of Decimal)
    Private ReadOnly _mParameterGroupNode As System.Nullable(Of Decimal)
    Private ReadOnly _mParameterId As System.Nullable(Of Decimal)
    Private ReadOnly _mParameterNode As System.Nullable(Of Decimal)
    ' ReSharper restore InconsistentNaming

End Class
End Namespace
