' Exposes a large batch of entity types as Entity Framework 6 DbSet properties, so code holding an
' RnDConnection can query and change them through one context. Because RnDConnection is partial,
' these properties join those declared in its other parts to form a single class. The Inherits
' DbContext here must agree with any other part that names a base class. Every set shares the
' context's single change tracker, so one SaveChanges call on that instance writes entities added
' or edited through different sets together.
Imports System.Data.Entity
Partial Public Class RnDConnection
    Inherits DbContext

#Region "Partial_Variables"
    ' Partial Public Property
    Public Property RndvSsHs As DbSet(Of RndvSsHs)
    ''' <summary>
    ''' EF6 finds each public DbSet(Of T) property on the context by convention and adds T to the
    ''' model it builds once per context type. It also assigns each property a set when the context
    ''' is constructed, so no code here has to call a setter.
    ''' </summary>
    Public Property RndvLcHsDetails As DbSet(Of RndvLcHsDetails)
    Public Property RndvSsHsDetails As DbSet(Of RndvSsHsDetails)
    Public Property RndvLcAfHsDetails As DbSet(Of RndvLcAfHsDetails)
    Public Property RndvLcAuHsDetails As DbSet(Of RndvLcAuHsDetails)
    Public Property RndvLcFaHsDetails As DbSet(Of RndvLcFaHsDetails)
    Public Property RndvLcFaUpHsDetails As DbSet(Of RndvLcFaUpHsDetails)
    Public Property RndvLcFaUsHsDetails As DbSet(Of RndvLcFaUsHsDetails)
    Public Property RndvLcLcTypeHsDetails As DbSet(Of RndvLcLcTypeHsDetails)
    Public Property RndvLcSsHsDetails As DbSet(Of RndvLcSsHsDetails)
    Public Property RndvLcTrHsDetails As DbSet(Of RndvLcTrHsDetails)

    ''' <summary>
    ''' Each property names a different entity type. If two properties pointed at the same type, EF
    ''' would reject the model, because one type may belong to only one set.
    ''' </summary>
    Public Property RndvIpIeAuHsDetails As DbSet(Of RndvIpIeAuHsDetails)
    Public Property RndvIpIeHsDetails As DbSet(Of RndvIpIeHsDetails)

    ''' <summary>
    ''' A property name must be unique across all partial parts of RnDConnection or the class will
    ''' not compile. The generic type argument alone decides which entity the set holds.
    ''' </summary>
    Public Property RndvPlIcHs As DbSet(Of RndvPlIcHs)
    Public Property RndvPlHs As DbSet(Of RndvPlHs)
    Public Property RndvPlHsDetails As DbSet(Of RndvPlHsDetails)
    Public Property RndvPlAuHsDetails As DbSet(Of RndvPlAuHsDetails)
    Public Property RndvPlIcAuHsDetails As DbSet(Of RndvPlIcAuHsDetails)
    Public Property RndvPlIcHsDetails As DbSet(Of RndvPlIcHsDetails)
    Public Property RndvPlIiHsDetails As DbSet(Of RndvPlIiHsDetails)

    ''' <summary>
    ''' These sets live in the same model as the ones above, so one LINQ query can join them within
    ''' a single context instance. EF refuses a query that mixes sets taken from two different
    ''' RnDConnection instances.
    ''' </summary>
    Public Property RndvPlIcAuLang As DbSet(Of RndvPlIcAuLang)
    Public Property RndvPlIcLang As DbSet(Of RndvPlIcLang)
    Public Property RndvPlIiLang As DbSet(Of RndvPlIiLang)
    Public Property RndvPltIpLang As DbSet(Of RndvPltIpLang)
    Public Property RndvPltIpAuLang As DbSet(Of RndvPltIpAuLang)

    ''' <summary>
    ''' Removing a property here drops its type from the model only if no other registered entity
    ''' reaches it through a navigation property. EF also adds every type it finds by following
    ''' navigations.
    ''' </summary>
    Public Property RndvMtAuHsDetails As DbSet(Of RndvMtAuHsDetails)
    Public Property RndvMtCellHsDetails As DbSet(Of RndvMtCellHsDetails)
    Public Property RndvMtCellListHsDetails As DbSet(Of RndvMtCellListHsDetails)
    Public Property RndvMtCellSpreadSheetCellHsDetails As DbSet(Of RndvMtCellSpreadSheetCellHsDetails)
    Public Property RndvIpIeSpreadSheetCellHsDetails As DbSet(Of RndvIpIeSpreadSheetCellHsDetails)
    Public Property RndvScIiSpreadSheetCellHsDetails As DbSet(Of RndvScIiSpreadSheetCellHsDetails)
    Public Property RndvScMeCellSpreadSheetCellHsDetails As DbSet(Of RndvScMeCellSpreadSheetCellHsDetails)
    Public Property RndvRqIiSpreadSheetCellHsDetails As DbSet(Of RndvRqIiSpreadSheetCellHsDetails)
    Public Property RndvWsIiSpreadSheetCellHsDetails As DbSet(Of RndvWsIiSpreadSheetCellHsDetails)
    Public Property RndvPlIiSpreadSheetCellHsDetails As DbSet(Of RndvPlIiSpreadSheetCellHsDetails)
    Public Property RndvWfIiSpreadSheetCellHsDetails As DbSet(Of RndvWfIiSpreadSheetCellHsDetails)
    Public Property RndvSpIiSpreadSheetCellHsDetails As DbSet(Of RndvSpIiSpreadSheetCellHsDetails)
    Public Property RndvMtCellSqlHsDetails As DbSet(Of RndvMtCellSqlHsDetails)
    Public Property RndvMtHsDetails As DbSet(Of RndvMtHsDetails)
    Public Property RndvMtMrHsDetails As DbSet(Of RndvMtMrHsDetails)
    Public Property RndvPpAuHsDetails As DbSet(Of RndvPpAuHsDetails)
    Public Property RndvPpHsDetails As DbSet(Of RndvPpHsDetails)
    Public Property RndvPpPrAuHsDetails As DbSet(Of RndvPpPrAuHsDetails)
    Public Property RndvPpPrHsDetails As DbSet(Of RndvPpPrHsDetails)
    Public Property RndvPpSpaHsDetails As DbSet(Of RndvPpSpaHsDetails)
    Public Property RndvPpSpbHsDetails As DbSet(Of RndvPpSpbHsDetails)
    Public Property RndvPpSpcHsDetails As DbSet(Of RndvPpSpcHsDetails)
    Public Property RndvPrAuHsDetails As DbSet(Of RndvPrAuHsDetails)
    ''' <summary>
    ''' Enumerating a set sends a new database query each time. The set's Local collection returns
    ''' only the entities this context already tracks and issues no query.
    ''' </summary>
    Public Property RndvPrHsDetails As DbSet(Of RndvPrHsDetails)
    Public Property RndvPrMtAuHsDetails As DbSet(Of RndvPrMtAuHsDetails)
    Public Property RndvPrMtHsDetails As DbSet(Of RndvPrMtHsDetails)
    Public Property RndvPtAuHsDetails As DbSet(Of RndvPtAuHsDetails)
    Public Property RndvPtCellIpHsDetails As DbSet(Of RndvPtCellIpHsDetails)
    Public Property RndvPtCellPpHsDetails As DbSet(Of RndvPtCellPpHsDetails)
    Public Property RndvPtCellStAuHsDetails As DbSet(Of RndvPtCellStAuHsDetails)
    Public Property RndvPtCellStHsDetails As DbSet(Of RndvPtCellStHsDetails)
    Public Property RndvRqAuHsDetails As DbSet(Of RndvRqAuHsDetails)
    Public Property RndvRqLoHsDetails As DbSet(Of RndvRqLoHsDetails)
    Public Property RndvRqHsDetails As DbSet(Of RndvRqHsDetails)
    Public Property RndvRqIcAuHsDetails As DbSet(Of RndvRqIcAuHsDetails)
    Public Property RndvRqIcHsDetails As DbSet(Of RndvRqIcHsDetails)
    Public Property RndvRqIiHsDetails As DbSet(Of RndvRqIiHsDetails)
    Public Property RndvRqPpAuHsDetails As DbSet(Of RndvRqPpAuHsDetails)
    ''' <summary>
    ''' A DbContext and its sets are not safe for use from several threads at once. Keep one
    ''' RnDConnection per unit of work.
    ''' </summary>
    Public Property RndvRqPpHsDetails As DbSet(Of RndvRqPpHsDetails)
    Public Property RndvRqRqHsDetails As DbSet(Of RndvRqRqHsDetails)
    Public Property RndvRqScHsDetails As DbSet(Of RndvRqScHsDetails)
    Public Property RndvRtAuHsDetails As DbSet(Of RndvRtAuHsDetails)
    Public Property RndvRtHsDetails As DbSet(Of RndvRtHsDetails)
    Public Property RndvRtIpAuHsDetails As DbSet(Of RndvRtIpAuHsDetails)
    Public Property RndvRtIpHsDetails As DbSet(Of RndvRtIpHsDetails)
    Public Property RndvRtLoHsDetails As DbSet(Of RndvRtLoHsDetails)
    Public Property RndvRtPpHsDetails As DbSet(Of RndvRtPpHsDetails)
    Public Property RndvRtRtAuHsDetails As DbSet(Of RndvRtRtAuHsDetails)
    Public Property RndvRtRtHsDetails As DbSet(Of RndvRtRtHsDetails)
    Public Property RndvRtStAuHsDetails As DbSet(Of RndvRtStAuHsDetails)
    Public Property RndvRtStHsDetails As DbSet(Of RndvRtStHsDetails)
    Public Property RndvScAuHsDetails As DbSet(Of RndvScAuHsDetails)
    Public Property RndvScLoHsDetails As DbSet(Of RndvScLoHsDetails)
    Public Property RndvScHsDetails As DbSet(Of RndvScHsDetails)
    Public Property RndvScIcAuHsDetails As DbSet(Of RndvScIcAuHsDetails)
    Public Property RndvScIcHsDetails As DbSet(Of RndvScIcHsDetails)
    Public Property RndvScIiHsDetails As DbSet(Of RndvScIiHsDetails)
    Public Property RndvScPaAuHsDetails As DbSet(Of RndvScPaAuHsDetails)
    Public Property RndvScPaDcHsDetails As DbSet(Of RndvScPaDcHsDetails)
    Public Property RndvScPaHsDetails As DbSet(Of RndvScPaHsDetails)
    Public Property RndvScPaSpaHsDetails As DbSet(Of RndvScPaSpaHsDetails)
    Public Property RndvScPaSpbHsDetails As DbSet(Of RndvScPaSpbHsDetails)
    ''' <summary>
    ''' Entities loaded through any of these sets are tracked by default. AsNoTracking keeps large
    ''' read-only loads out of the tracker and out of the next SaveChanges.
    ''' </summary>
    Public Property RndvScPaSpcHsDetails As DbSet(Of RndvScPaSpcHsDetails)

#End Region

End Class
