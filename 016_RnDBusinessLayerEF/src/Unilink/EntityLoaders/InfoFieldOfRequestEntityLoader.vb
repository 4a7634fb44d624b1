' Loads info-field rows of type RndvRqIi that belong to one request, using the parent-aware loader
' base. The constructor stores the request id and the optional info-card id and node, then
' registers one unique-key filter and two property filters built for this row type. GetEntity
' turns each optional id that holds a value into a decimal parameter and then delegates to the
' base. The base reads the parent key, its column name, the ordering and the entity set from the
' overrides below.
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.Unilink.EntityLoaders.Filters
Imports RnD.BusinessLayer.EF.Unilink.EntityLoaders.Filters.UniqueKey
Imports RnD.Common
Imports RnD.Model.EF

Namespace Unilink.EntityLoaders
<LogAspect()>
Friend Class InfoFieldOfRequestEntityLoader
    Inherits EntityWithSpecificParentLoaderBase(Of RndvRqIi)

    ' ##Region "Constructors"

    Public Sub New(AObjectContext As System.Data.Entity.Core.Objects.ObjectContext, APropertyFilters As Dictionary(Of String, String), ARequestId As Decimal, AInfoCardId As Decimal?, AInfoCardNode As Decimal?)
        ' Nothing is passed as the third base argument. The parent relation comes instead from
        ' ParentsId and ParentsIdPropertyName.
        MyBase.New(AObjectContext, APropertyFilters, Nothing)
        _mRequestId = ARequestId
        _mInfoCardId = AInfoCardId
        _mInfoCardNode = AInfoCardNode

        ' The unique-key filter receives the raw filter dictionary, while the property filters are
        ' constructed without it.
        UniqueKeyFilterHandlers.Add(New InfoFieldOfRequestUniqueKeyFilter(APropertyFilters))
        PropertyFilterHandlers.Add(New [Property].InfoFieldOfRequestPropertyFilter)
        PropertyFilterHandlers.Add(New [Property].IndexFilter(Of RndvRqIi))
    End Sub

    ' ##EndRegion "Constructors"

    ' ##Region "Methods"


    Friend Overrides Function GetEntity() As RndvRqIi
        ' A missing info-card id or node adds no parameter, so the lookup is not narrowed on that
        ' column. Both checks run before MyBase.GetEntity is called.
        If _mInfoCardId IsNot Nothing Then
            HandleDecimalParameter(Utils.GetLocalizedPropertyName(Of RndvRqIi, Decimal)(Function(x) x.IC), _mInfoCardId)
        End If
        If _mInfoCardNode IsNot Nothing Then
            HandleDecimalParameter(Utils.GetLocalizedPropertyName(Of RndvRqIi, Decimal)(Function(x) x.ICNODE), _mInfoCardNode)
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
            ' Yields text of the form entity.<name>, using the localized name of IINODE. If that
            ' name is IINODE, the clause reads entity.IINODE.
            Return $"entity.{Utils.GetLocalizedPropertyName(Of RndvRqIi, Decimal)(Function(x) x.IINODE)}"
        End Get
    End Property

    ''' <summary>
    ''' Gives the same set as the expression below, but as a plain delegate. Keep the two pointing
    ''' at RndvRqIi together.
    ''' </summary>
    Protected Overrides ReadOnly Property MainEntitySelectorFunc As Func(Of RnDConnection, System.Data.Entity.DbSet(Of RndvRqIi))
        Get
            Return Function(x) x.RndvRqIi
        End Get
    End Property

    ''' <summary>
    ''' This is the expression-tree form of the selector above, which a query provider can inspect
    ''' rather than only invoke.
    ''' </summary>
    Protected Overrides ReadOnly Property MainEntitySelectorExpression As System.Linq.Expressions.Expression(Of Func(Of RnDConnection, System.Data.Entity.DbSet(Of RndvRqIi)))
        Get
            Return Function(x) x.RndvRqIi
        End Get
    End Property

    ''' <summary>
    ''' The request id from the constructor is the fixed parent key, and it is matched against the
    ''' RQ column named below.
    ''' </summary>
    Protected Overrides ReadOnly Property ParentsId As Decimal
        Get
            Return _mRequestId
        End Get
    End Property

    Protected Overrides ReadOnly Property ParentsIdPropertyName As String
        Get
            Return Utils.GetLocalizedPropertyName(Of RndvRqIi, Decimal)(Function(x) x.RQ)
        End Get
    End Property

    ' ##EndRegion "Properties"

    ' ##Region "Other"

    Private ReadOnly _mRequestId As Decimal
    ''' <summary>
    ''' Nothing in either of these fields means no parameter is added for that column.
    ''' </summary>
    Private ReadOnly _mInfoCardId As System.Nullable(Of Decimal)
    Private ReadOnly _mInfoCardNode As System.Nullable(Of Decimal)

    ' ##EndRegion "Other"

End Class
End Namespace
