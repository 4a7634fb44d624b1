' Exposes entity sets on the Entity Framework 6 context RnDConnection, which derives from
' DbContext, so that callers can query and change the listed entity types through one context
' instance. The declarations fall into three groups: types whose names end in HsDetails, the
' single type RndvEqCat, and types whose names end in Lang. Each property has a public setter, so
' DbContext fills it with a live DbSet when the context is constructed. Callers need no setup
' beyond creating the context, and each set shares that context's change tracker and connection.
Imports System.Data.Entity

Partial Public Class RnDConnection
    Inherits DbContext

    ''' <summary>
    ''' Each property here adds its entity type to the context model. A LINQ query over one of these
    ''' sets becomes SQL that runs only when the result is enumerated. Add and Remove only queue
    ''' changes, which reach the database when SaveChanges is called on the same context instance.
    ''' </summary>
    Public Property RndvScPaSqcHsDetails As DbSet(Of RndvScPaSqcHsDetails)
    Public Property RndvScPaTdHsDetails As DbSet(Of RndvScPaTdHsDetails)
    Public Property RndvScPgAuHsDetails As DbSet(Of RndvScPgAuHsDetails)
    Public Property RndvScPgHsDetails As DbSet(Of RndvScPgHsDetails)
    Public Property RndvStAuHsDetails As DbSet(Of RndvStAuHsDetails)
    Public Property RndvStHsDetails As DbSet(Of RndvStHsDetails)
    Public Property RndvStStHsDetails As DbSet(Of RndvStStHsDetails)
    Public Property RndvStIpAuHsDetails As DbSet(Of RndvStIpAuHsDetails)
    Public Property RndvStIpHsDetails As DbSet(Of RndvStIpHsDetails)
    Public Property RndvStLoHsDetails As DbSet(Of RndvStLoHsDetails)
    Public Property RndvStPpAuHsDetails As DbSet(Of RndvStPpAuHsDetails)
    Public Property RndvStPpHsDetails As DbSet(Of RndvStPpHsDetails)
    Public Property RndvStPrFreqHsDetails As DbSet(Of RndvStPrFreqHsDetails)
    Public Property RndvUpAuHsDetails As DbSet(Of RndvUpAuHsDetails)
    Public Property RndvUpHsDetails As DbSet(Of RndvUpHsDetails)
    Public Property RndvUsAuHsDetails As DbSet(Of RndvUsAuHsDetails)
    Public Property RndvUsHsDetails As DbSet(Of RndvUsHsDetails)
    Public Property RndvWpHsDetails As DbSet(Of RndvWpHsDetails)
    Public Property RndvWsAuHsDetails As DbSet(Of RndvWsAuHsDetails)
    Public Property RndvWsHsDetails As DbSet(Of RndvWsHsDetails)
    Public Property RndvWsIcAuHsDetails As DbSet(Of RndvWsIcAuHsDetails)
    Public Property RndvWsIcHsDetails As DbSet(Of RndvWsIcHsDetails)
    Public Property RndvWsIiHsDetails As DbSet(Of RndvWsIiHsDetails)
    Public Property RndvWtAuHsDetails As DbSet(Of RndvWtAuHsDetails)
    Public Property RndvWtHsDetails As DbSet(Of RndvWtHsDetails)
    Public Property RndvWtIpAuHsDetails As DbSet(Of RndvWtIpAuHsDetails)
    Public Property RndvWtIpHsDetails As DbSet(Of RndvWtIpHsDetails)
    Public Property RndvWtRowsHsDetails As DbSet(Of RndvWtRowsHsDetails)
    ''' <summary>
    ''' The Plt sets sit after the Wt sets rather than in name order. Declaration order here has no
    ''' effect on mapping, since EF6 takes a table name from the entity type's name, not from the
    ''' property's name or position.
    ''' </summary>
    Public Property RndvPltHsDetails As DbSet(Of RndvPltHsDetails)
    Public Property RndvPltAuHsDetails As DbSet(Of RndvPltAuHsDetails)
    Public Property RndvPltIpAuHsDetails As DbSet(Of RndvPltIpAuHsDetails)
    Public Property RndvPltIpHsDetails As DbSet(Of RndvPltIpHsDetails)
    Public Property RndvPltWellHsDetails As DbSet(Of RndvPltWellHsDetails)
    Public Property RndvWellTypeHsDetails As DbSet(Of RndvWellTypeHsDetails)


    ''' <summary>
    ''' This type is the only one in this declaration without an HsDetails or Lang suffix. Renaming
    ''' the property changes only the member callers use; under EF6's default conventions the table
    ''' still follows the type name.
    ''' </summary>
    Public Property RndvEqCat As DbSet(Of RndvEqCat)

    ''' <summary>
    ''' The Lang sets start here. Each one maps its own entity type, so two sets never share tracked
    ''' instances even when their names differ only by the Au infix.
    ''' </summary>
    Public Property RndvAuLang As DbSet(Of RndvAuLang)
    Public Property RndvCommentLang As DbSet(Of RndvCommentLang)
    Public Property RndvContextDetailsLang As DbSet(Of RndvContextDetailsLang)
    Public Property RndvCyAuLang As DbSet(Of RndvCyAuLang)
    Public Property RndvCyLang As DbSet(Of RndvCyLang)
    Public Property RndvDcTpLang As DbSet(Of RndvDcTpLang)
    Public Property RndvEqAuLang As DbSet(Of RndvEqAuLang)
    Public Property RndvEqCtLang As DbSet(Of RndvEqCtLang)
    Public Property RndvEqIntLang As DbSet(Of RndvEqIntLang)
    Public Property RndvEqLang As DbSet(Of RndvEqLang)
    Public Property RndvEqTpLang As DbSet(Of RndvEqTpLang)
    Public Property RndvIeAuLang As DbSet(Of RndvIeAuLang)
    Public Property RndvIeLang As DbSet(Of RndvIeLang)
    Public Property RndvIeListLang As DbSet(Of RndvIeListLang)
    Public Property RndvIpAuLang As DbSet(Of RndvIpAuLang)
    Public Property RndvIpIeAuLang As DbSet(Of RndvIpIeAuLang)
    Public Property RndvIpIeLang As DbSet(Of RndvIpIeLang)
    Public Property RndvWfTpIpLang As DbSet(Of RndvWfTpIpLang)
    Public Property RndvFrIpLang As DbSet(Of RndvFrIpLang)
    Public Property RndvStIpLang As DbSet(Of RndvStIpLang)
    Public Property RndvRtIpLang As DbSet(Of RndvRtIpLang)
    Public Property RndvWtIpLang As DbSet(Of RndvWtIpLang)
    Public Property RndvIpLang As DbSet(Of RndvIpLang)
    Public Property RndvLcAuLang As DbSet(Of RndvLcAuLang)
    Public Property RndvLcLang As DbSet(Of RndvLcLang)
    Public Property RndvLyDetailsLang As DbSet(Of RndvLyDetailsLang)
    Public Property RndvLyBomHeaderDetailsLang As DbSet(Of RndvLyBomHeaderDetailsLang)
    Public Property RndvFmLyDetailsLang As DbSet(Of RndvFmLyDetailsLang)
    Public Property RndvLyLang As DbSet(Of RndvLyLang)
    Public Property RndvMtAuLang As DbSet(Of RndvMtAuLang)
    Public Property RndvMtCellLang As DbSet(Of RndvMtCellLang)
    Public Property RndvMtLang As DbSet(Of RndvMtLang)
    Public Property RndvPpAuLang As DbSet(Of RndvPpAuLang)
    Public Property RndvPpLang As DbSet(Of RndvPpLang)
    Public Property RndvPpPrAuLang As DbSet(Of RndvPpPrAuLang)
    Public Property RndvPrAuLang As DbSet(Of RndvPrAuLang)
    Public Property RndvPrLang As DbSet(Of RndvPrLang)
    Public Property RndvPrMtAuLang As DbSet(Of RndvPrMtAuLang)
    Public Property RndvRpLabelLang As DbSet(Of RndvRpLabelLang)
    Public Property RndvRpTpLang As DbSet(Of RndvRpTpLang)
    Public Property RndvRtAuLang As DbSet(Of RndvRtAuLang)
    Public Property RndvRtIpAuLang As DbSet(Of RndvRtIpAuLang)
    Public Property RndvRtLang As DbSet(Of RndvRtLang)
    Public Property RndvRtRtAuLang As DbSet(Of RndvRtRtAuLang)
    Public Property RndvRtStAuLang As DbSet(Of RndvRtStAuLang)
    Public Property RndvStAuLang As DbSet(Of RndvStAuLang)
    Public Property RndvStIpAuLang As DbSet(Of RndvStIpAuLang)
    Public Property RndvStLang As DbSet(Of RndvStLang)
    Public Property RndvStPpAuLang As DbSet(Of RndvStPpAuLang)
    Public Property RndvTkDetailsLang As DbSet(Of RndvTkDetailsLang)
    Public Property RndvTkLang As DbSet(Of RndvTkLang)
    Public Property RndvUpAuLang As DbSet(Of RndvUpAuLang)
    Public Property RndvUsAuLang As DbSet(Of RndvUsAuLang)
    Public Property RndvWtAuLang As DbSet(Of RndvWtAuLang)
    Public Property RndvPltAuLang As DbSet(Of RndvPltAuLang)
    Public Property RndvWtIpAuLang As DbSet(Of RndvWtIpAuLang)
    Public Property RndvWtLang As DbSet(Of RndvWtLang)
    Public Property RndvPltLang As DbSet(Of RndvPltLang)
    Public Property RndvBlobLang As DbSet(Of RndvBlobLang)
    ''' <summary>
    ''' The last set in the class. Removing any property here can take its type out of the model
    ''' unless a navigation property on another mapped type still reaches it. That changes the model
    ''' the context builds at first use.
    ''' </summary>
    Public Property RndvChAuLang As DbSet(Of RndvChAuLang)

End Class
