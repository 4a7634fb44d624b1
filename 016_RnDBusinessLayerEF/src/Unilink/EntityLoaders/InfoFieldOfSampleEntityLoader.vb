' Loads info-field rows of type RndvScIi that belong to one sample, using the parent-aware loader
' base. The constructor keeps the sample id and the optional info-card id and node, and registers
' one unique-key filter plus two property filters for this row type. GetEntity adds a decimal
' parameter for each optional id that is set and then defers to the base. The base takes the
' parent key, ordering and entity set from the property overrides.
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.Unilink.EntityLoaders.Filters
Imports RnD.BusinessLayer.EF.Unilink.EntityLoaders.Filters.UniqueKey
Imports RnD.Common
Imports RnD.Model.EF

Namespace Unilink.EntityLoaders
<LogAspect()>
Friend Class InfoFieldOfSampleEntityLoader
    Inherits EntityWithSpecificParentLoaderBase(Of RndvScIi)


    Public Sub New(AObjectContext As System.Data.Entity.Core.Objects.ObjectContext, APropertyFilters As Dictionary(Of String, String), aSampleId As Decimal, AInfoCardId As Decimal?, AInfoCardNode As Decimal?)
        ' The third base argument is Nothing, because the parent link is given through ParentsId
        ' and ParentsIdPropertyName.
        MyBase.New(AObjectContext, APropertyFilters, Nothing)
        _mSampleId = aSampleId
        _mInfoCardId = AInfoCardId
        _mInfoCardNode = AInfoCardNode

        ' Only the unique-key filter is built from the incoming filter dictionary.
        UniqueKeyFilterHandlers.Add(New InfoFieldOfSampleUniqueKeyFilter(APropertyFilters))
        PropertyFilterHandlers.Add(New [Property].InfoFieldOfSamplePropertyFilter())
        PropertyFilterHandlers.Add(New [Property].IndexFilter(Of RndvScIi)())
    End Sub

    ' ##Region "Methods"

    Friend Overrides Function GetEntity() As RndvScIi
        ' Each optional key is applied only when it has a value, and always before
        ' MyBase.GetEntity runs.
        If _mInfoCardId IsNot Nothing Then
            HandleDecimalParameter(Utils.GetLocalizedPropertyName(Of RndvScIi, Decimal)(Function(x) x.IC), _mInfoCardId)
        End If
        If _mInfoCardNode IsNot Nothing Then
            HandleDecimalParameter(Utils.GetLocalizedPropertyName(Of RndvScIi, Decimal)(Function(x) x.ICNODE), _mInfoCardNode)
        End If

        Return MyBase.GetEntity()
    End Function

    ' ##EndRegion "Methods"

    ' ##Region "Properties"

    Protected Overrides ReadOnly Property ObjectName As String
        Get
            Return "InfoField"
        End Get
    End Property

    Protected Overrides ReadOnly Property OrderByClause As String
        Get
            ' Produces entity.<localized name of IINODE>, so results are ordered by the info-field
            ' node.
            Return $"entity.{Utils.GetLocalizedPropertyName(Of RndvScIi, Decimal)(Function(x) x.IINODE)}"
        End Get
    End Property

    ''' <summary>
    ''' This delegate and the expression below must both return RndvScIi.
    ''' </summary>
    Protected Overrides ReadOnly Property MainEntitySelectorFunc As Func(Of RnDConnection, System.Data.Entity.DbSet(Of RndvScIi))
        Get
            Return Function(x) x.RndvScIi
        End Get
    End Property

    ''' <summary>
    ''' The expression-tree form lets a query provider translate the selector rather than only call
    ''' it.
    ''' </summary>
    Protected Overrides ReadOnly Property MainEntitySelectorExpression As System.Linq.Expressions.Expression(Of Func(Of RnDConnection, System.Data.Entity.DbSet(Of RndvScIi)))
        Get
            Return Function(x) x.RndvScIi
        End Get
    End Property

    ''' <summary>
    ''' The sample id is the fixed parent key, matched against the SC column named below.
    ''' </summary>
    Protected Overrides ReadOnly Property ParentsId As Decimal
        Get
            Return _mSampleId
        End Get
    End Property

    Protected Overrides ReadOnly Property ParentsIdPropertyName As String
        Get
            Return Utils.GetLocalizedPropertyName(Of RndvScIi, Decimal)(Function(x) x.SC)
        End Get
    End Property

    ' ##EndRegion "Properties"

    ' ##Region "Other"

    Private ReadOnly _mSampleId As Decimal
    ''' <summary>
    ''' A value of Nothing leaves the matching column unfiltered in GetEntity.
    ''' </summary>
    Private ReadOnly _mInfoCardId As System.Nullable(Of Decimal)
    Private ReadOnly _mInfoCardNode As System.Nullable(Of Decimal)

    ' ##EndRegion "Other"

End Class
End Namespace
