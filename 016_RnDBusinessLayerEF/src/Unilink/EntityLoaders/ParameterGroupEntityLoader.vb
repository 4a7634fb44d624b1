' Loads parameter-group rows (RndvScPg) for one sample. The constructor keeps the sample id and
' registers a unique-key filter, a parameter-group property filter and an index filter. GetEntity
' adds the sample id as a decimal parameter and then defers to EntityLoaderBase. The base reads
' the ordering and entity set from the overrides below.
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.Unilink.EntityLoaders.Filters
Imports RnD.BusinessLayer.EF.Unilink.EntityLoaders.Filters.UniqueKey
Imports RnD.Common
Imports RnD.Model.EF

Namespace Unilink.EntityLoaders
<LogAspect()>
Friend Class ParameterGroupEntityLoader
    Inherits EntityLoaderBase(Of RndvScPg)

    Public Sub New(AObjectContext As System.Data.Entity.Core.Objects.ObjectContext, APropertyFilters As Dictionary(Of String, String), aSampleId As Decimal)
        MyBase.New(AObjectContext, APropertyFilters, Nothing)
        _mSampleId = aSampleId
        ' The filter is built from the base PropertyFilters property, which MyBase.New has set up
        ' from APropertyFilters.
        UniqueKeyFilterHandlers.Add(New ParameterGroupUniqueKeyFilter(PropertyFilters))
        PropertyFilterHandlers.Add(New [Property].ParameterGroupPropertyFilter)
        PropertyFilterHandlers.Add(New [Property].IndexFilter(Of RndvScPg))
    End Sub

    Friend Overrides Function GetEntity() As RndvScPg
        ' There are no optional keys, so every call is narrowed only by sample, plus whatever the
        ' registered filters add.
        HandleDecimalParameter(Utils.GetLocalizedPropertyName(Of RndvScPg, Decimal)(Function(x) x.SC), _mSampleId)

        Return MyBase.GetEntity()
    End Function

    Protected Overrides ReadOnly Property ObjectName As String
        Get
            Return "ParameterGroup"
        End Get
    End Property

    Protected Overrides ReadOnly Property OrderByClause As String
        Get
            ' The clause reads entity.<localized PGNODE name>, which orders groups by their node.
            Return $"entity.{Utils.GetLocalizedPropertyName(Of RndvScPg, Decimal)(Function(x) x.PGNODE)}"
        End Get
    End Property

    ''' <summary>
    ''' This delegate and the expression below both select RndvScPg and must stay in step.
    ''' </summary>
    Protected Overrides ReadOnly Property MainEntitySelectorFunc As Func(Of RnDConnection, System.Data.Entity.DbSet(Of RndvScPg))
        Get
            Return Function(x) x.RndvScPg
        End Get
    End Property

    Protected Overrides ReadOnly Property MainEntitySelectorExpression As System.Linq.Expressions.Expression(Of Func(Of RnDConnection, System.Data.Entity.DbSet(Of RndvScPg)))
        Get
            Return Function(x) x.RndvScPg
        End Get
    End Property

    ' ReSharper disable InconsistentNaming
    Private ReadOnly _mSampleId As Decimal
    ' ReSharper restore InconsistentNaming

End Class
End Namespace
