Imports System.Data.Entity

Imports System.Data.Entity.Core
Imports System.Data.Entity.Core.Objects
Imports Z.EntityFramework.Extensions
Imports RnD.Common.Ninject
Imports LorriVio.AuditTrail.Logger
Imports BULogger = LorriVio.AuditTrail.Logger

Partial Public Class RnDConnection
    Inherits DbContext
#Region "DbSet"
    ''' <summary>
    ''' Each public DbSet property with a public setter is assigned by the DbContext base
    ''' constructor through reflection, which is why no set is assigned in this file. If the setter
    ''' is removed or the property is made ReadOnly, EF6 skips it, it stays Nothing, and the first
    ''' query through it throws a NullReferenceException. The order, blank lines and grouping of
    ''' these declarations have no effect on the model. A set does not touch the database until its
    ''' query is enumerated or a method such as Find runs.
    ''' </summary>
    Public Property RndvUpTk As DbSet(Of RndvUpTk)
    ''' <summary>
    ''' An entity type may appear in only one DbSet property of this context. EF6 refuses to build a
    ''' model that exposes two object sets for the same type, so a second property of an existing
    ''' type fails on first use of the context.
    ''' </summary>
    Public Property RndvUpUs As DbSet(Of RndvUpUs)
    Public Property RndvUsTkPref As DbSet(Of RndvUsTkPref)
    ''' <summary>
    ''' These properties are not Overridable, so a test cannot replace a set by subclassing the
    ''' context. Because the setter is public, any caller holding the context can swap a set or set
    ''' it to Nothing, and later queries through that property then use the replacement.
    ''' </summary>
    Public Property RndvOtDetails As DbSet(Of RndvOtDetails)
    Public Property RndvPlSc As DbSet(Of RndvPlSc)
    Public Property RndvPlScMeCell As DbSet(Of RndvPlScMeCell)
    Public Property RndvEtAc As DbSet(Of RndvEtAc)
    ''' <summary>
    ''' All sets in this class share one change tracker. Entities added, changed or removed through
    ''' different sets are written together by a single SaveChanges call, which EF6 wraps in one
    ''' transaction by default. If the call fails, none of those writes is kept.
    ''' </summary>
    Public Property RndvEtHs As DbSet(Of RndvEtHs)
    Public Property RndvEtHsDetails As DbSet(Of RndvEtHsDetails)
    Public Property RndvSchAc As DbSet(Of RndvSchAc)
    Public Property RndvSchEvAc As DbSet(Of RndvSchEvAc)
    Public Property RndvSchEvHs As DbSet(Of RndvSchEvHs)
    Public Property RndvSchEvHsDetails As DbSet(Of RndvSchEvHsDetails)
    Public Property RndvSchEvIcAc As DbSet(Of RndvSchEvIcAc)
    Public Property RndvSchEvIcHsDetails As DbSet(Of RndvSchEvIcHsDetails)
    Public Property RndvSchEvIiAc As DbSet(Of RndvSchEvIiAc)
    Public Property RndvSchEvIiHsDetails As DbSet(Of RndvSchEvIiHsDetails)
    Public Property RndvSchEvSc As DbSet(Of RndvSchEvSc)
    Public Property RndvSchEvTestPlan As DbSet(Of RndvSchEvTestPlan)
    Public Property RndvSchHs As DbSet(Of RndvSchHs)
    Public Property RndvSchHsDetails As DbSet(Of RndvSchHsDetails)
    Public Property RndvSchGroup As DbSet(Of RndvSchGroup)
    Public Property RndvSchtAc As DbSet(Of RndvSchtAc)
    Public Property RndvSchtEt As DbSet(Of RndvSchtEt)
    Public Property RndvSchtEtHsDetails As DbSet(Of RndvSchtEtHsDetails)
    Public Property RndvSchtHs As DbSet(Of RndvSchtHs)
    Public Property RndvSchtHsDetails As DbSet(Of RndvSchtHsDetails)
    Public Property RndvEtAuHsDetails As DbSet(Of RndvEtAuHsDetails)
    Public Property RndvEtAuLang As DbSet(Of RndvEtAuLang)
    Public Property RndvEtLang As DbSet(Of RndvEtLang)
    Public Property RndvSchAuHsDetails As DbSet(Of RndvSchAuHsDetails)
    Public Property RndvSchAuLang As DbSet(Of RndvSchAuLang)
    Public Property RndvSchEvIcLang As DbSet(Of RndvSchEvIcLang)
    Public Property RndvSchEvIiLang As DbSet(Of RndvSchEvIiLang)
    Public Property RndvSchLang As DbSet(Of RndvSchLang)
    Public Property RndvSchtAuHsDetails As DbSet(Of RndvSchtAuHsDetails)
    Public Property RndvSchtAuLang As DbSet(Of RndvSchtAuLang)
    Public Property RndvSchtLang As DbSet(Of RndvSchtLang)
    Public Property RndvRqSc As DbSet(Of RndvRqSc)
    Public Property RndvWfSc As DbSet(Of RndvWfSc)
    Public Property RndvLcAf As DbSet(Of RndvLcAf)
    Public Property RndvLcSs As DbSet(Of RndvLcSs)
    Public Property RndvLcTr As DbSet(Of RndvLcTr)
    Public Property RndvSsWl As DbSet(Of RndvSsWl)
    Public Property RndvScLo As DbSet(Of RndvScLo)
    Public Property RndvRqLo As DbSet(Of RndvRqLo)
    Public Property RndvRqPl As DbSet(Of RndvRqPl)
    Public Property RndvMtCell As DbSet(Of RndvMtCell)
    Public Property RndvMtCellSpin As DbSet(Of RndvMtCellSpin)
    Public Property RndvLyHs As DbSet(Of RndvLyHs)
    Public Property RndvLyHsDetails As DbSet(Of RndvLyHsDetails)
    Public Property RndvRqSp As DbSet(Of RndvRqSp)
    Public Property RndvPpPr As DbSet(Of RndvPpPr)
    Public Property RndvStPp As DbSet(Of RndvStPp)
    Public Property RndvRtSt As DbSet(Of RndvRtSt)
    Public Property RndvRtPp As DbSet(Of RndvRtPp)
    Public Property RndvObjects As DbSet(Of RndvObjects)
    Public Property RndvWeekNr As DbSet(Of RndvWeekNr)
    Public Property RndvYearNr As DbSet(Of RndvYearNr)
    Public Property RndvCounter As DbSet(Of RndvCounter)
    Public Property RndvEvRules As DbSet(Of RndvEvRules)
    Public Property RndvEvRulesDelayed As DbSet(Of RndvEvRulesDelayed)
    Public Property RndvEvTimed As DbSet(Of RndvEvTimed)
    Public Property RndvUcObjectCounter As DbSet(Of RndvUcObjectCounter)
    Public Property RndvStLo As DbSet(Of RndvStLo)
    Public Property RndvRtLo As DbSet(Of RndvRtLo)
    Public Property RndvSystem As DbSet(Of RndvSystem)
    Public Property RndvVFormat As DbSet(Of RndvVFormat)
    Public Property RndvStPrFreq As DbSet(Of RndvStPrFreq)
    Public Property RndvPrMt As DbSet(Of RndvPrMt)
    Public Property RndvStMtFreq As DbSet(Of RndvStMtFreq)
    Public Property RndvSession As DbSet(Of RndvSession)
    Public Property RndvPpSpa As DbSet(Of RndvPpSpa)
    Public Property RndvPpSpb As DbSet(Of RndvPpSpb)
    Public Property RndvPpSpc As DbSet(Of RndvPpSpc)
    Public Property RndvScPaSpa As DbSet(Of RndvScPaSpa)
    Public Property RndvScPaSpb As DbSet(Of RndvScPaSpb)
    Public Property RndvScPaSpc As DbSet(Of RndvScPaSpc)
    Public Property RndvRScPaSpa As DbSet(Of RndvRScPaSpa)
    Public Property RndvRScPaSpb As DbSet(Of RndvRScPaSpb)
    Public Property RndvRScPaSpc As DbSet(Of RndvRScPaSpc)
    Public Property RndvIeSql As DbSet(Of RndvIeSql)
    Public Property RndvEv As DbSet(Of RndvEv)
    Public Property RndvMyFaList As DbSet(Of RndvMyFaList)
    Public Property RndvMyTkList As DbSet(Of RndvMyTkList)
    Public Property RndvScMeCellInput As DbSet(Of RndvScMeCellInput)
    Public Property RndvScMeCellListOutput As DbSet(Of RndvScMeCellListOutput)
    Public Property RndvScMeCellOutput As DbSet(Of RndvScMeCellOutput)
    Public Property RndvUnitHs As DbSet(Of RndvUnitHs)
    Public Property RndvUnitHsDetails As DbSet(Of RndvUnitHsDetails)
    Public Property RndvUnitLang As DbSet(Of RndvUnitLang)
    Public Property RndvRScMeCellSpreadSheet As DbSet(Of RndvRScMeCellSpreadSheet)
    Public Property RndvRScMeCellSpreadSheetCell As DbSet(Of RndvRScMeCellSpreadSheetCell)

    Public Property RndvMtCellSql As DbSet(Of RndvMtCellSql)
    Public Property RndvIeSpin As DbSet(Of RndvIeSpin)
    Public Property RndvDcAc As DbSet(Of RndvDcAc)

#Region "Audittrail"
    ''' <summary>
    ''' The #Region around these sets only folds them in the editor. They are mapped, queried and
    ''' tracked exactly like the sets outside it, and moving a property in or out of the region
    ''' changes nothing at run time.
    ''' </summary>
    Public Property RndvIeAc As DbSet(Of RndvIeAc)
    Public Property RndvIpAc As DbSet(Of RndvIpAc)
    Public Property RndvMtAc As DbSet(Of RndvMtAc)
    Public Property RndvPpAc As DbSet(Of RndvPpAc)
    Public Property RndvPrAc As DbSet(Of RndvPrAc)
    Public Property RndvRqAc As DbSet(Of RndvRqAc)
    Public Property RndvRqIcAc As DbSet(Of RndvRqIcAc)
    Public Property RndvRqIiAc As DbSet(Of RndvRqIiAc)
    Public Property RndvRtAc As DbSet(Of RndvRtAc)
    Public Property RndvScAc As DbSet(Of RndvScAc)
    Public Property RndvScIcAc As DbSet(Of RndvScIcAc)
    Public Property RndvScIiAc As DbSet(Of RndvScIiAc)
    Public Property RndvScMeAc As DbSet(Of RndvScMeAc)
    Public Property RndvScPaAc As DbSet(Of RndvScPaAc)
    Public Property RndvScPgAc As DbSet(Of RndvScPgAc)
    Public Property RndvStAc As DbSet(Of RndvStAc)
    Public Property RndvPlAc As DbSet(Of RndvPlAc)

#End Region
    ''' <summary>
    ''' As elsewhere in this class, the property name and its entity type name are identical.
    ''' Renaming the property without the type, or the other way round, breaks that one-to-one
    ''' pattern that the rest of the declarations follow.
    ''' </summary>
    Public Property RndvRtRt As DbSet(Of RndvRtRt)
    Public Property RndvStSt As DbSet(Of RndvStSt)
    Public Property RndvScSc As DbSet(Of RndvScSc)
    Public Property RndvRqRq As DbSet(Of RndvRqRq)
    Public Property RndvSpSp As DbSet(Of RndvSpSp)
    Public Property RndvTkPref As DbSet(Of RndvTkPref)
    Public Property RndvTkFilterExpression As DbSet(Of RndvTkFilterExpression)
    Public Property RndvLyPref As DbSet(Of RndvLyPref)
    Public Property RndvLcFa As DbSet(Of RndvLcFa)
    Public Property RndvLcFaUp As DbSet(Of RndvLcFaUp)
    Public Property RndvLcFaUs As DbSet(Of RndvLcFaUs)
    Public Property RndvLyDetailsCPs As DbSet(Of RndvLyDetailsCPs)
    Public Property RndvTkDetailsHsDetails As DbSet(Of RndvTkDetailsHsDetails)
    Public Property RndvTkDetailsSql As DbSet(Of RndvTkDetailsSql)
    Public Property RndvTkDetailsSqlHsDetails As DbSet(Of RndvTkDetailsSqlHsDetails)
    Public Property RndvTkRp As DbSet(Of RndvTkRp)
    Public Property RndvRpAc As DbSet(Of RndvRpAc)
    Public Property RndvRpDef As DbSet(Of RndvRpDef)
    Public Property RndvRpCmdArg As DbSet(Of RndvRpCmdArg)
    Public Property RndvPref As DbSet(Of RndvPref)
    Public Property RndvLang As DbSet(Of RndvLang)
    Public Property RndvRss As DbSet(Of RndvRss)
    Public Property RndvRssProp As DbSet(Of RndvRssProp)
    Public Property RndvAuSql As DbSet(Of RndvAuSql)

    Public Property RndvLoCs As DbSet(Of RndvLoCs)
    Public Property RndvLoHs As DbSet(Of RndvLoHs)
    Public Property RndvLoHsDetails As DbSet(Of RndvLoHsDetails)
    Public Property RndvLoTypeHs As DbSet(Of RndvLoTypeHs)
    Public Property RndvLoTypeHsDetails As DbSet(Of RndvLoTypeHsDetails)
    Public Property RndvPtAc As DbSet(Of RndvPtAc)
    Public Property RndvPtCellIp As DbSet(Of RndvPtCellIp)
    Public Property RndvPtCellPp As DbSet(Of RndvPtCellPp)
    Public Property RndvPtCellSt As DbSet(Of RndvPtCellSt)
    Public Property RndvPtCs As DbSet(Of RndvPtCs)
    Public Property RndvPtCsCn As DbSet(Of RndvPtCsCn)
    Public Property RndvPtIp As DbSet(Of RndvPtIp)
    Public Property RndvPtTp As DbSet(Of RndvPtTp)
    Public Property RndvSdAc As DbSet(Of RndvSdAc)
    Public Property RndvSdCellSc As DbSet(Of RndvSdCellSc)
    Public Property RndvSdCs As DbSet(Of RndvSdCs)
    Public Property RndvSdCsCn As DbSet(Of RndvSdCsCn)
    Public Property RndvSdIcAc As DbSet(Of RndvSdIcAc)
    Public Property RndvSdIiAc As DbSet(Of RndvSdIiAc)
    Public Property RndvSdSc As DbSet(Of RndvSdSc)
    Public Property RndvSdTp As DbSet(Of RndvSdTp)

    Public Property RndvUsFa As DbSet(Of RndvUsFa)
    Public Property RndvUpAc As DbSet(Of RndvUpAc)
    Public Property RndvFa As DbSet(Of RndvFa)
    Public Property RndvUpFa As DbSet(Of RndvUpFa)

    Public Property RndvRqIcPk As DbSet(Of RndvRqIcPk)
    Public Property RndvScIcPk As DbSet(Of RndvScIcPk)
    Public Property RndvScMePk As DbSet(Of RndvScMePk)
    Public Property RndvScPaPk As DbSet(Of RndvScPaPk)
    Public Property RndvScPgPk As DbSet(Of RndvScPgPk)
    Public Property RndvWellType As DbSet(Of RndvWellType)
    Public Property RndvWsAc As DbSet(Of RndvWsAc)
    Public Property RndvWsSc As DbSet(Of RndvWsSc)
    Public Property RndvWtAc As DbSet(Of RndvWtAc)
    Public Property RndvPltAc As DbSet(Of RndvPltAc)
    Public Property RndvWtRows As DbSet(Of RndvWtRows)

    Public Property RndvWsScIi As DbSet(Of RndvWsScIi)
    Public Property RndvWsScMe As DbSet(Of RndvWsScMe)

    Public Property RndvWsScMeHsDetails As DbSet(Of RndvWsScMeHsDetails)
    Public Property RndvPlIcPk As DbSet(Of RndvPlIcPk)
    Public Property RndvPlIiPk As DbSet(Of RndvPlIiPk)
    Public Property RndvWsIcAc As DbSet(Of RndvWsIcAc)
    Public Property RndvWsIiAc As DbSet(Of RndvWsIiAc)
    Public Property RndvPlIcAc As DbSet(Of RndvPlIcAc)
    Public Property RndvPltWell As DbSet(Of RndvPltWell)
    Public Property RndvPltMtCells As DbSet(Of RndvPltMtCells)
    Public Property RndvWsIcPk As DbSet(Of RndvWsIcPk)
    Public Property RndvWsIiPk As DbSet(Of RndvWsIiPk)
    Public Property RndvObDcTp As DbSet(Of RndvObDcTp)
    Public Property RndvDcTpFlTp As DbSet(Of RndvDcTpFlTp)
    Public Property RndvFlTp As DbSet(Of RndvFlTp)
    Public Property RndvFlTpExt As DbSet(Of RndvFlTpExt)
    Public Property RndvScPaDc As DbSet(Of RndvScPaDc)
    Public Property RndvPlIiAc As DbSet(Of RndvPlIiAc)
    Public Property RndvCyAc As DbSet(Of RndvCyAc)
    Public Property RndvContextAc As DbSet(Of RndvContextAc)
    Public Property RndvPrCy As DbSet(Of RndvPrCy)
    Public Property RndvCyStyle As DbSet(Of RndvCyStyle)
    Public Property RndvStyleDef As DbSet(Of RndvStyleDef)
    Public Property RndvStyleDefList As DbSet(Of RndvStyleDefList)

    Public Property RndvEqEqTp As DbSet(Of RndvEqEqTp)
    Public Property RndvChAc As DbSet(Of RndvChAc)
    Public Property RndvWpAc As DbSet(Of RndvWpAc)
    Public Property RndvWpContent As DbSet(Of RndvWpContent)
    Public Property RndvCurrency As DbSet(Of RndvCurrency)
    Public Property RndvUsPref As DbSet(Of RndvUsPref)
    Public Property RndvUsLp As DbSet(Of RndvUsLp)
    Public Property RndvEqAc As DbSet(Of RndvEqAc)
    Public Property RndvChDpPa As DbSet(Of RndvChDpPa)
    Public Property RndvEqDetails As DbSet(Of RndvEqDetails)
    Public Property RndvScMeAuHsDetails As DbSet(Of RndvScMeAuHsDetails)
    Public Property RndvScMeCellHsDetails As DbSet(Of RndvScMeCellHsDetails)
    Public Property RndvScMeHsDetails As DbSet(Of RndvScMeHsDetails)
    Public Property RndvEqEq As DbSet(Of RndvEqEq)
    Public Property RndvMtCellEqTp As DbSet(Of RndvMtCellEqTp)
    Public Property RndvMtEqTp As DbSet(Of RndvMtEqTp)
    Public Property RndvChHs As DbSet(Of RndvChHs)
    Public Property RndvContactDetailsHs As DbSet(Of RndvContactDetailsHs)
    Public Property RndvContactHs As DbSet(Of RndvContactHs)
    Public Property RndvCyHs As DbSet(Of RndvCyHs)
    Public Property RndvDcHs As DbSet(Of RndvDcHs)
    Public Property RndvEqHs As DbSet(Of RndvEqHs)
    Public Property RndvIeHs As DbSet(Of RndvIeHs)
    Public Property RndvIpHs As DbSet(Of RndvIpHs)
    Public Property RndvMtHs As DbSet(Of RndvMtHs)
    Public Property RndvPpHs As DbSet(Of RndvPpHs)
    Public Property RndvPrHs As DbSet(Of RndvPrHs)
    Public Property RndvPtHs As DbSet(Of RndvPtHs)
    Public Property RndvRpHs As DbSet(Of RndvRpHs)
    Public Property RndvRqHs As DbSet(Of RndvRqHs)
    Public Property RndvRqIcHs As DbSet(Of RndvRqIcHs)
    Public Property RndvRtHs As DbSet(Of RndvRtHs)
    Public Property RndvScHs As DbSet(Of RndvScHs)
    Public Property RndvScIcHs As DbSet(Of RndvScIcHs)
    Public Property RndvScMeHs As DbSet(Of RndvScMeHs)
    Public Property RndvScPaHs As DbSet(Of RndvScPaHs)
    Public Property RndvScPgHs As DbSet(Of RndvScPgHs)
    Public Property RndvSdHs As DbSet(Of RndvSdHs)
    Public Property RndvSdIcHs As DbSet(Of RndvSdIcHs)
    Public Property RndvStHs As DbSet(Of RndvStHs)
    Public Property RndvUcHs As DbSet(Of RndvUcHs)
    Public Property RndvUpHs As DbSet(Of RndvUpHs)
    Public Property RndvUsHs As DbSet(Of RndvUsHs)
    Public Property RndvWpHs As DbSet(Of RndvWpHs)
    Public Property RndvWsHs As DbSet(Of RndvWsHs)
    Public Property RndvWsIcHs As DbSet(Of RndvWsIcHs)
    Public Property RndvWtHs As DbSet(Of RndvWtHs)
    Public Property RndvPltHs As DbSet(Of RndvPltHs)
    Public Property RndvWellTypeHs As DbSet(Of RndvWellTypeHs)
    Public Property RndvAuHs As DbSet(Of RndvAuHs)
    Public Property RndvAuHsDetails As DbSet(Of RndvAuHsDetails)
    Public Property RndvAuListHsDetails As DbSet(Of RndvAuListHsDetails)
    Public Property RndvAuSqlHsDetails As DbSet(Of RndvAuSqlHsDetails)
    Public Property RndvLoginHs As DbSet(Of RndvLoginHs)
    Public Property RndvChHsDetails As DbSet(Of RndvChHsDetails)
    Public Property RndvContactDetailsHsDetails As DbSet(Of RndvContactDetailsHsDetails)
    Public Property RndvContactHsDetails As DbSet(Of RndvContactHsDetails)
    Public Property RndvCyHsDetails As DbSet(Of RndvCyHsDetails)
    Public Property RndvCyStyleHsDetails As DbSet(Of RndvCyStyleHsDetails)
    Public Property RndvDcAuHsDetails As DbSet(Of RndvDcAuHsDetails)
    Public Property RndvDcHsDetails As DbSet(Of RndvDcHsDetails)
    Public Property RndvEqHsDetails As DbSet(Of RndvEqHsDetails)
    Public Property RndvIeAuHsDetails As DbSet(Of RndvIeAuHsDetails)
    Public Property RndvIeHsDetails As DbSet(Of RndvIeHsDetails)
    Public Property RndvIeListHsDetails As DbSet(Of RndvIeListHsDetails)
    Public Property RndvIeSpinHsDetails As DbSet(Of RndvIeSpinHsDetails)
    Public Property RndvIeReferenceHsDetails As DbSet(Of RndvIeReferenceHsDetails)

    Public Property RndvIeSqlHsDetails As DbSet(Of RndvIeSqlHsDetails)

    Public Property RndvIpAuHsDetails As DbSet(Of RndvIpAuHsDetails)
    Public Property RndvIpHsDetails As DbSet(Of RndvIpHsDetails)
    Public Property RndvLcHs As DbSet(Of RndvLcHs)

    Public Property RndvSsHs As DbSet(Of RndvSsHs)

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

    Public Property RndvIpIeAuHsDetails As DbSet(Of RndvIpIeAuHsDetails)
    Public Property RndvIpIeHsDetails As DbSet(Of RndvIpIeHsDetails)
    Public Property RndvPlIcHs As DbSet(Of RndvPlIcHs)
    Public Property RndvPlHs As DbSet(Of RndvPlHs)
    Public Property RndvPlHsDetails As DbSet(Of RndvPlHsDetails)
    Public Property RndvPlAuHsDetails As DbSet(Of RndvPlAuHsDetails)
    Public Property RndvPlIcAuHsDetails As DbSet(Of RndvPlIcAuHsDetails)
    Public Property RndvPlIcHsDetails As DbSet(Of RndvPlIcHsDetails)
    Public Property RndvPlIiHsDetails As DbSet(Of RndvPlIiHsDetails)
    Public Property RndvPlIcAuLang As DbSet(Of RndvPlIcAuLang)
    Public Property RndvPlIcLang As DbSet(Of RndvPlIcLang)
    Public Property RndvPlIiLang As DbSet(Of RndvPlIiLang)
    Public Property RndvPltIpLang As DbSet(Of RndvPltIpLang)
    Public Property RndvPltIpAuLang As DbSet(Of RndvPltIpAuLang)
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

    Public Property RndvScPaSpcHsDetails As DbSet(Of RndvScPaSpcHsDetails)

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

    Public Property RndvPltHsDetails As DbSet(Of RndvPltHsDetails)

    Public Property RndvPltAuHsDetails As DbSet(Of RndvPltAuHsDetails)

    Public Property RndvPltIpAuHsDetails As DbSet(Of RndvPltIpAuHsDetails)

    Public Property RndvPltIpHsDetails As DbSet(Of RndvPltIpHsDetails)

    Public Property RndvPltWellHsDetails As DbSet(Of RndvPltWellHsDetails)


    Public Property RndvWellTypeHsDetails As DbSet(Of RndvWellTypeHsDetails)

    Public Property RndvEqCat As DbSet(Of RndvEqCat)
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
    Public Property RndvChAuLang As DbSet(Of RndvChAuLang)
    Public Property RndvChLang As DbSet(Of RndvChLang)
    Public Property RndvCnLang As DbSet(Of RndvCnLang)
    Public Property RndvCsAuLang As DbSet(Of RndvCsAuLang)
    Public Property RndvCsCnLang As DbSet(Of RndvCsCnLang)
    Public Property RndvCsLang As DbSet(Of RndvCsLang)
    Public Property RndvDcAuLang As DbSet(Of RndvDcAuLang)
    Public Property RndvDcLang As DbSet(Of RndvDcLang)
    Public Property RndvLoAuLang As DbSet(Of RndvLoAuLang)
    Public Property RndvLoLang As DbSet(Of RndvLoLang)
    Public Property RndvLuLang As DbSet(Of RndvLuLang)
    Public Property RndvMtCellListLang As DbSet(Of RndvMtCellListLang)
    Public Property RndvRpAuLang As DbSet(Of RndvRpAuLang)
    Public Property RndvRqIcLang As DbSet(Of RndvRqIcLang)
    Public Property RndvRqIiLang As DbSet(Of RndvRqIiLang)
    Public Property RndvRqLang As DbSet(Of RndvRqLang)
    Public Property RndvRqPpLang As DbSet(Of RndvRqPpLang)
    Public Property RndvRScMeCellLang As DbSet(Of RndvRScMeCellLang)
    Public Property RndvRScPaLang As DbSet(Of RndvRScPaLang)
    Public Property RndvRScPgLang As DbSet(Of RndvRScPgLang)
    Public Property RndvScAuLang As DbSet(Of RndvScAuLang)
    Public Property RndvScIcAuLang As DbSet(Of RndvScIcAuLang)
    Public Property RndvScIcLang As DbSet(Of RndvScIcLang)
    Public Property RndvScIiLang As DbSet(Of RndvScIiLang)
    Public Property RndvScLang As DbSet(Of RndvScLang)
    Public Property RndvLpLang As DbSet(Of RndvLpLang)
    Public Property RndvWdgLang As DbSet(Of RndvWdgLang)
    Public Property RndvScMeAuLang As DbSet(Of RndvScMeAuLang)
    Public Property RndvScMeCellLang As DbSet(Of RndvScMeCellLang)
    Public Property RndvScMeCellListLang As DbSet(Of RndvScMeCellListLang)
    Public Property RndvScMeLang As DbSet(Of RndvScMeLang)
    Public Property RndvScPaAuLang As DbSet(Of RndvScPaAuLang)
    Public Property RndvScPaLang As DbSet(Of RndvScPaLang)
    Public Property RndvScPgAuLang As DbSet(Of RndvScPgAuLang)
    Public Property RndvScPgLang As DbSet(Of RndvScPgLang)
    Public Property RndvSsLang As DbSet(Of RndvSsLang)
    Public Property RndvUcLang As DbSet(Of RndvUcLang)
    Public Property RndvWpAuLang As DbSet(Of RndvWpAuLang)
    Public Property RndvWpLang As DbSet(Of RndvWpLang)
    Public Property RndvWsAuLang As DbSet(Of RndvWsAuLang)
    Public Property RndvWsIcAuLang As DbSet(Of RndvWsIcAuLang)
    Public Property RndvWsIcLang As DbSet(Of RndvWsIcLang)
    Public Property RndvWsIiLang As DbSet(Of RndvWsIiLang)
    Public Property RndvPlAuLang As DbSet(Of RndvPlAuLang)
    Public Property RndvCyAuHsDetails As DbSet(Of RndvCyAuHsDetails)

    Public Property RndvRScMeLang As DbSet(Of RndvRScMeLang)
    Public Property RndvRqAuLang As DbSet(Of RndvRqAuLang)
    Public Property RndvContextLang As DbSet(Of RndvContextLang)
    Public Property RndvRtClLang As DbSet(Of RndvRtClLang)
    Public Property RndvWsLang As DbSet(Of RndvWsLang)
    Public Property RndvPlLang As DbSet(Of RndvPlLang)

    Public Property RndvEqAuHsDetails As DbSet(Of RndvEqAuHsDetails)
    Public Property RndvEqCtHsDetails As DbSet(Of RndvEqCtHsDetails)
    Public Property RndvEqEqHsDetails As DbSet(Of RndvEqEqHsDetails)
    Public Property RndvEqEqTpHsDetails As DbSet(Of RndvEqEqTpHsDetails)
    Public Property RndvEqIntHsDetails As DbSet(Of RndvEqIntHsDetails)

    Public Property RndvWpAuHsDetails As DbSet(Of RndvWpAuHsDetails)
    Public Property RndvLcLcType As DbSet(Of RndvLcLcType)
    Public Property RndvSpApproval As DbSet(Of RndvSpApproval)
    Public Property RndvSpSsApproval As DbSet(Of RndvSpSsApproval)
    Public Property RndvMaterialLang As DbSet(Of RndvMaterialLang)
    Public Property RndvMaterialHs As DbSet(Of RndvMaterialHs)
    Public Property RndvMaterialHsDetails As DbSet(Of RndvMaterialHsDetails)
    Public Property RndvPc As DbSet(Of RndvPc)
    Public Property RndvPcGo As DbSet(Of RndvPcGo)
    Public Property RndvPcTypes As DbSet(Of RndvPcTypes)
    Public Property RndvPcDetails As DbSet(Of RndvPcDetails)
    Public Property RndvPcHs As DbSet(Of RndvPcHs)
    Public Property RndvPcHsDetails As DbSet(Of RndvPcHsDetails)
    Public Property RndvPcAuHsDetails As DbSet(Of RndvPcAuHsDetails)
    Public Property RndvPcAuLang As DbSet(Of RndvPcAuLang)
    Public Property RndvSpIiLy As DbSet(Of RndvSpIiLy)
    Public Property RndvRqIiLy As DbSet(Of RndvRqIiLy)
    Public Property RndvSpIiPpsgAu As DbSet(Of RndvSpIiPpsgAu)
    Public Property RndvRqIiPpsgAu As DbSet(Of RndvRqIiPpsgAu)
    Public Property RndvWfAc As DbSet(Of RndvWfAc)
    Public Property RndvSpAc As DbSet(Of RndvSpAc)
    Public Property RndvMaterialAuHsDetails As DbSet(Of RndvMaterialAuHsDetails)
    Public Property RndvWfLang As DbSet(Of RndvWfLang)
    Public Property RndvWfAuLang As DbSet(Of RndvWfAuLang)
    Public Property RndvSpAuLang As DbSet(Of RndvSpAuLang)
    Public Property RndvMaterialAuLang As DbSet(Of RndvMaterialAuLang)
    Public Property RndvSpLang As DbSet(Of RndvSpLang)
    Public Property RndvSpIiPpsgCellLang As DbSet(Of RndvSpIiPpsgCellLang)
    Public Property RndvRqIiPpsgCellLang As DbSet(Of RndvRqIiPpsgCellLang)
    Public Property RndvSpIcAc As DbSet(Of RndvSpIcAc)
    Public Property RndvSpIcAuLang As DbSet(Of RndvSpIcAuLang)
    Public Property RndvSpIcLang As DbSet(Of RndvSpIcLang)
    Public Property RndvSpIiAc As DbSet(Of RndvSpIiAc)
    Public Property RndvSpIiLang As DbSet(Of RndvSpIiLang)
    Public Property RndvWfIcAc As DbSet(Of RndvWfIcAc)
    Public Property RndvWfIcAuLang As DbSet(Of RndvWfIcAuLang)
    Public Property RndvWfIcLang As DbSet(Of RndvWfIcLang)
    Public Property RndvWfIiAc As DbSet(Of RndvWfIiAc)
    Public Property RndvWfIiLang As DbSet(Of RndvWfIiLang)
    Public Property RndvWfHs As DbSet(Of RndvWfHs)
    Public Property RndvWfHsDetails As DbSet(Of RndvWfHsDetails)
    Public Property RndvWfIcAuHsDetails As DbSet(Of RndvWfIcAuHsDetails)
    Public Property RndvWfIcHs As DbSet(Of RndvWfIcHs)
    Public Property RndvWfIcHsDetails As DbSet(Of RndvWfIcHsDetails)
    Public Property RndvWfIiHsDetails As DbSet(Of RndvWfIiHsDetails)
    Public Property RndvSpHs As DbSet(Of RndvSpHs)
    Public Property RndvSpHsDetails As DbSet(Of RndvSpHsDetails)
    Public Property RndvSpIcAuHsDetails As DbSet(Of RndvSpIcAuHsDetails)
    Public Property RndvSpIcHs As DbSet(Of RndvSpIcHs)

    Public Property RndvFmMatHs As DbSet(Of RndvFmMatHs)

    Public Property RndvFmMatAuHs As DbSet(Of RndvFmMatAuHs)

    Public Property RndvFmMatPriceHs As DbSet(Of RndvFmMatPriceHs)

    Public Property RndvFmFavoriteHs As DbSet(Of RndvFmFavoriteHs)

    Public Property RndvFmLyDetailsHs As DbSet(Of RndvFmLyDetailsHs)

    Public Property RndvFmCPsHs As DbSet(Of RndvFmCPsHs)

    Public Property RndvFmCompHs As DbSet(Of RndvFmCompHs)

    Public Property RndvFmPsHs As DbSet(Of RndvFmPsHs)
    Public Property RndvSpIcHsDetails As DbSet(Of RndvSpIcHsDetails)
    Public Property RndvFmPsHsDetails As DbSet(Of RndvFmPsHsDetails)
    Public Property RndvFmMatHsDetails As DbSet(Of RndvFmMatHsDetails)

    Public Property RndvFmMatAuHsDetails As DbSet(Of RndvFmMatAuHsDetails)

    Public Property RndvFmMatPriceHsDetails As DbSet(Of RndvFmMatPriceHsDetails)

    Public Property RndvFmFavoriteHsDetails As DbSet(Of RndvFmFavoriteHsDetails)

    Public Property RndvFmLyDetailsHsDetails As DbSet(Of RndvFmLyDetailsHsDetails)

    Public Property RndvFmCPsHsDetails As DbSet(Of RndvFmCPsHsDetails)

    Public Property RndvFmCompHsDetails As DbSet(Of RndvFmCompHsDetails)
    Public Property RndvSpIiHsDetails As DbSet(Of RndvSpIiHsDetails)

    Public Property RndvStypeApproval As DbSet(Of RndvStypeApproval)

    Public Property RndvStypeHs As DbSet(Of RndvStypeHs)

    Public Property RndvStypeHsDetails As DbSet(Of RndvStypeHsDetails)

    Public Property RndvStypeLang As DbSet(Of RndvStypeLang)

    Public Property RndvSpAuHsDetails As DbSet(Of RndvSpAuHsDetails)

    Public Property RndvWfAuHsDetails As DbSet(Of RndvWfAuHsDetails)
    Public Property RndvIpIePsDa As DbSet(Of RndvIpIePsDa)
    Public Property RndvIpIePsLang As DbSet(Of RndvIpIePsLang)

    Public Property RndvIpIePsAuLang As DbSet(Of RndvIpIePsAuLang)

    Public Property RndvIpIePsAuHsDetails As DbSet(Of RndvIpIePsAuHsDetails)

    Public Property RndvIpIePsHsDetails As DbSet(Of RndvIpIePsHsDetails)

    Public Property RndvSpIiPpsgRowHsDetails As DbSet(Of RndvSpIiPpsgRowHsDetails)

    Public Property RndvRqIiPpsgRowHsDetails As DbSet(Of RndvRqIiPpsgRowHsDetails)

    Public Property RndvSpIiPpsgCellHsDetails As DbSet(Of RndvSpIiPpsgCellHsDetails)
    Public Property RndvRqIiPpsgCellHsDetails As DbSet(Of RndvRqIiPpsgCellHsDetails)
    Public Property RndvBomImplosion As DbSet(Of RndvBomImplosion)
    Public Property RndvWfTpAc As DbSet(Of RndvWfTpAc)
    Public Property RndvWfTpAuHsDetails As DbSet(Of RndvWfTpAuHsDetails)
    Public Property RndvWfTpAuLang As DbSet(Of RndvWfTpAuLang)
    Public Property RndvWfTpHs As DbSet(Of RndvWfTpHs)
    Public Property RndvWfTpHsDetails As DbSet(Of RndvWfTpHsDetails)

    Public Property RndvWfTpIpAuHsDetails As DbSet(Of RndvWfTpIpAuHsDetails)

    Public Property RndvWfTpIpHs As DbSet(Of RndvWfTpIpHs)

    Public Property RndvWfTpIpHsDetails As DbSet(Of RndvWfTpIpHsDetails)

    Public Property RndvWfScHsDetails As DbSet(Of RndvWfScHsDetails)

    Public Property RndvWfTpLang As DbSet(Of RndvWfTpLang)

    Public Property RndvWfTpIpAuLang As DbSet(Of RndvWfTpIpAuLang)

    Public Property RndvFrAc As DbSet(Of RndvFrAc)

    Public Property RndvFrAuHsDetails As DbSet(Of RndvFrAuHsDetails)

    Public Property RndvFrAuLang As DbSet(Of RndvFrAuLang)

    Public Property RndvFrHs As DbSet(Of RndvFrHs)

    Public Property RndvFrHsDetails As DbSet(Of RndvFrHsDetails)

    Public Property RndvFrIpAuHsDetails As DbSet(Of RndvFrIpAuHsDetails)

    Public Property RndvFrIpHs As DbSet(Of RndvFrIpHs)

    Public Property RndvFrIpHsDetails As DbSet(Of RndvFrIpHsDetails)

    Public Property RndvFrLang As DbSet(Of RndvFrLang)

    Public Property RndvFrIpAuLang As DbSet(Of RndvFrIpAuLang)
    Public Property RndvIePp As DbSet(Of RndvIePp)
    Public Property RndvMaterialLo As DbSet(Of RndvMaterialLo)

    Public Property RndvMaterialLoHsDetails As DbSet(Of RndvMaterialLoHsDetails)
    Public Property RndvBomExplosion As DbSet(Of RndvBomExplosion)
    Public Property RndvBomExplosionAc As DbSet(Of RndvBomExplosionAc)
    Public Property RndvBomExplosionHs As DbSet(Of RndvBomExplosionHs)
    Public Property RndvBomHeaderAc As DbSet(Of RndvBomHeaderAc)
    Public Property RndvBomHeaderHs As DbSet(Of RndvBomHeaderHs)
    Public Property RndvBomHeaderLang As DbSet(Of RndvBomHeaderLang)
    Public Property RndvBomItem As DbSet(Of RndvBomItem)
    Public Property RndvBomItemHs As DbSet(Of RndvBomItemHs)
    Public Property RndvBomHeaderHsDetails As DbSet(Of RndvBomHeaderHsDetails)

    Public Property RndvBomItemHsDetails As DbSet(Of RndvBomItemHsDetails)
    Public Property RndvWfIcPk As DbSet(Of RndvWfIcPk)
    Public Property RndvSpIcPk As DbSet(Of RndvSpIcPk)

    Public Property RndvVersionInfo As DbSet(Of RndvVersionInfo)
    Public Property RndvCp As DbSet(Of RndvCp)
    Public Property RndvCpLang As DbSet(Of RndvCpLang)

    Public Property RndvEqMr As DbSet(Of RndvEqMr)
    Public Property RndvEqMrHsDetails As DbSet(Of RndvEqMrHsDetails)
    Public Property RndvMtMr As DbSet(Of RndvMtMr)
    Public Property RndvBomUsage As DbSet(Of RndvBomUsage)
    Public Property RndvTkHs As DbSet(Of RndvTkHs)
    Public Property RndvTkHsDetails As DbSet(Of RndvTkHsDetails)

    Public Property RndvBomItemAuHsDetails As DbSet(Of RndvBomItemAuHsDetails)
    Public Property RndvBomExplosionAuHsDetails As DbSet(Of RndvBomExplosionAuHsDetails)
    Public Property RndvSpContext As DbSet(Of RndvSpContext)
    Public Property RndvIeReference As DbSet(Of RndvIeReference)
    Public Property RndvIeLy As DbSet(Of RndvIeLy)

    Public Property RndvRqIcAuLang As DbSet(Of RndvRqIcAuLang)

    Public Property RndvAuListLang As DbSet(Of RndvAuListLang)
    Public Property RndvLyTypes As DbSet(Of RndvLyTypes)

    Public Property RndvTkTypes As DbSet(Of RndvTkTypes)

    Public Property RndvBomItemAuLang As DbSet(Of RndvBomItemAuLang)
    Public Property RndvStDc As DbSet(Of RndvStDc)
    Public Property RndvEqDc As DbSet(Of RndvEqDc)
    Public Property RndvMtDc As DbSet(Of RndvMtDc)
    Public Property RndvIpIeFormula As DbSet(Of RndvIpIeFormula)

    Public Property RndvWfIiFormula As DbSet(Of RndvWfIiFormula)

    Public Property RndvSpIiFormula As DbSet(Of RndvSpIiFormula)
    Public Property RndvRqIiFormula As DbSet(Of RndvRqIiFormula)
    Public Property RndvFbSheet As DbSet(Of RndvFbSheet)

    Public Property RndvFbSheetColumn As DbSet(Of RndvFbSheetColumn)
    Public Property RndvFmMat As DbSet(Of RndvFmMat)
    Public Property RndvFmMatPrice As DbSet(Of RndvFmMatPrice)
    Public Property RndvFmBomHeader As DbSet(Of RndvFmBomHeader)
    Public Property RndvFmLy As DbSet(Of RndvFmLy)
    Public Property RndvFmPs As DbSet(Of RndvFmPs)
    Public Property RndvFmCPs As DbSet(Of RndvFmCPs)
    Public Property RndvFmComp As DbSet(Of RndvFmComp)
    Public Property RndvFmRolledupComp As DbSet(Of RndvFmRolledupComp)
    Public Property RndvFmFavorite As DbSet(Of RndvFmFavorite)
    Public Property RndvFtFavorite As DbSet(Of RndvFtFavorite)
    Public Property RndvFtLy As DbSet(Of RndvFtLy)


    Public Property RndvAlHs As DbSet(Of RndvAlHs)
    Public Property RndvAlHsDetails As DbSet(Of RndvAlHsDetails)
    Public Property RndvAlLang As DbSet(Of RndvAlLang)
    Public Property RndvGrHs As DbSet(Of RndvGrHs)
    Public Property RndvGrHsDetails As DbSet(Of RndvGrHsDetails)
    Public Property RndvGrLang As DbSet(Of RndvGrLang)
    Public Property RndvFnHs As DbSet(Of RndvFnHs)
    Public Property RndvFnHsDetails As DbSet(Of RndvFnHsDetails)
    Public Property RndvFnLang As DbSet(Of RndvFnLang)
    Public Property RndvCompHs As DbSet(Of RndvCompHs)
    Public Property RndvCompHsDetails As DbSet(Of RndvCompHsDetails)
    Public Property RndvSynHs As DbSet(Of RndvSynHs)
    Public Property RndvSynHsDetails As DbSet(Of RndvSynHsDetails)
    Public Property RndvSynLang As DbSet(Of RndvSynLang)
    Public Property RndvCompLang As DbSet(Of RndvCompLang)
    Public Property RndvCompAl As DbSet(Of RndvCompAl)
    Public Property RndvLoAl As DbSet(Of RndvLoAl)
    Public Property RndvCompSyn As DbSet(Of RndvCompSyn)
    Public Property RndvCompGr As DbSet(Of RndvCompGr)
    Public Property RndvCompFn As DbSet(Of RndvCompFn)
    Public Property RndvRegSyn As DbSet(Of RndvRegSyn)
    Public Property RndvSpIiCompAl As DbSet(Of RndvSpIiCompAl)
    Public Property RndvSpIiCompLang As DbSet(Of RndvSpIiCompLang)
    Public Property RndvContactAc As DbSet(Of RndvContactAc)
    Public Property RndvContactAuLang As DbSet(Of RndvContactAuLang)
    Public Property RndvContactIcAc As DbSet(Of RndvContactIcAc)
    Public Property RndvContactIcLang As DbSet(Of RndvContactIcLang)
    Public Property RndvContactIiAc As DbSet(Of RndvContactIiAc)
    Public Property RndvContactIiLang As DbSet(Of RndvContactIiLang)
    Public Property RndvEnAc As DbSet(Of RndvEnAc)
    Public Property RndvEnIcAc As DbSet(Of RndvEnIcAc)
    Public Property RndvEnIcLang As DbSet(Of RndvEnIcLang)
    Public Property RndvEnIiAc As DbSet(Of RndvEnIiAc)
    Public Property RndvEnIiLang As DbSet(Of RndvEnIiLang)
    Public Property RndvEnIiPs As DbSet(Of RndvEnIiPs)
    Public Property RndvEnLang As DbSet(Of RndvEnLang)
    Public Property RndvSpIiCompAuLang As DbSet(Of RndvSpIiCompAuLang)
    Public Property RndvContactAuHsDetails As DbSet(Of RndvContactAuHsDetails)
    Public Property RndvEnHs As DbSet(Of RndvEnHs)
    Public Property RndvEnHsDetails As DbSet(Of RndvEnHsDetails)
    Public Property RndvCompAuHsDetails As DbSet(Of RndvCompAuHsDetails)
    Public Property RndvCompAuLang As DbSet(Of RndvCompAuLang)
    Public Property RndvRegHs As DbSet(Of RndvRegHs)
    Public Property RndvRegHsDetails As DbSet(Of RndvRegHsDetails)
    Public Property RndvRegLang As DbSet(Of RndvRegLang)
    Public Property RndvEnIcHs As DbSet(Of RndvEnIcHs)
    Public Property RndvEnIcHsDetails As DbSet(Of RndvEnIcHsDetails)
    Public Property RndvEnIiHsDetails As DbSet(Of RndvEnIiHsDetails)
    Public Property RndvEnAuHsDetails As DbSet(Of RndvEnAuHsDetails)
    Public Property RndvEnAuLang As DbSet(Of RndvEnAuLang)
    Public Property RndvEnIcAuHsDetails As DbSet(Of RndvEnIcAuHsDetails)
    Public Property RndvEnIcAuLang As DbSet(Of RndvEnIcAuLang)
    Public Property RndvEnIiPsAuHsDetails As DbSet(Of RndvEnIiPsAuHsDetails)
    Public Property RndvEnIiPsAuLang As DbSet(Of RndvEnIiPsAuLang)

    Public Property RndvRtClHs As DbSet(Of RndvRtClHs)
    Public Property RndvRtClHsDetails As DbSet(Of RndvRtClHsDetails)
    Public Property RndvEnIiCompAl As DbSet(Of RndvEnIiCompAl)
    Public Property RndvEnIiCompAuHsDetails As DbSet(Of RndvEnIiCompAuHsDetails)
    Public Property RndvEnIiCompAuLang As DbSet(Of RndvEnIiCompAuLang)
    Public Property RndvEnIiCompHs As DbSet(Of RndvEnIiCompHs)
    Public Property RndvEnIiCompHsDetails As DbSet(Of RndvEnIiCompHsDetails)
    Public Property RndvEnIiCompLang As DbSet(Of RndvEnIiCompLang)
    Public Property RndvEnIiFormula As DbSet(Of RndvEnIiFormula)

    Public Property RndvLpWdg As DbSet(Of RndvLpWdg)
    Public Property RndvWdgTkShortcut As DbSet(Of RndvWdgTkShortcut)
    Public Property RndvWdgTkShortcutExpression As DbSet(Of RndvWdgTkShortcutExpression)
    Public Property RndvContactDc As DbSet(Of RndvContactDc)

    ''' <summary>
    ''' Each spreadsheet set and its cell set are separate properties with separate entity types.
    ''' Removing one does not remove the other from the context, and each needs its own entry here
    ''' for callers to query it directly.
    ''' </summary>
    Public Property RndvMtCellSpreadSheet As DbSet(Of RndvMtCellSpreadSheet)
    Public Property RndvMtCellSpreadSheetCell As DbSet(Of RndvMtCellSpreadSheetCell)
    Public Property RndvIpIeSpreadSheet As DbSet(Of RndvIpIeSpreadSheet)
    Public Property RndvIpIeSpreadSheetCell As DbSet(Of RndvIpIeSpreadSheetCell)
    Public Property RndvScMeCellSpreadSheet As DbSet(Of RndvScMeCellSpreadSheet)
    Public Property RndvScMeCellSpreadSheetCell As DbSet(Of RndvScMeCellSpreadSheetCell)

    Public Property RndvScMeCellSpreadSheetCellOutput As DbSet(Of RndvScMeCellSpreadSheetCellOutput)

    Public Property RndvScIiSpreadSheet As DbSet(Of RndvScIiSpreadSheet)
    Public Property RndvScIiSpreadSheetCell As DbSet(Of RndvScIiSpreadSheetCell)
    Public Property RndvRqIiSpreadSheet As DbSet(Of RndvRqIiSpreadSheet)
    Public Property RndvRqIiSpreadSheetCell As DbSet(Of RndvRqIiSpreadSheetCell)
    Public Property RndvWsIiSpreadSheet As DbSet(Of RndvWsIiSpreadSheet)
    Public Property RndvWsIiSpreadSheetCell As DbSet(Of RndvWsIiSpreadSheetCell)
    Public Property RndvPlIiSpreadSheet As DbSet(Of RndvPlIiSpreadSheet)
    Public Property RndvPlIiSpreadSheetCell As DbSet(Of RndvPlIiSpreadSheetCell)
    Public Property RndvWfIiSpreadSheet As DbSet(Of RndvWfIiSpreadSheet)
    Public Property RndvWfIiSpreadSheetCell As DbSet(Of RndvWfIiSpreadSheetCell)
    Public Property RndvSpIiSpreadSheet As DbSet(Of RndvSpIiSpreadSheet)
    Public Property RndvSpIiSpreadSheetCell As DbSet(Of RndvSpIiSpreadSheetCell)
    Public Property RndvSpreadSheetCoCellValidation As DbSet(Of RndvSpreadSheetCoCellValidation)
    Public Property RndvSpreadSheetCo As DbSet(Of RndvSpreadSheetCo)
    Public Property RndvSpreadSheetCoName As DbSet(Of RndvSpreadSheetCoName)
    Public Property RndvSpreadSheetCoColumn As DbSet(Of RndvSpreadSheetCoColumn)
    Public Property RndvSpreadSheetCoRow As DbSet(Of RndvSpreadSheetCoRow)
    Public Property RndvSpreadSheetCoWs As DbSet(Of RndvSpreadSheetCoWs)
    Public Property RndvSpreadSheetOpCellValidation As DbSet(Of RndvSpreadSheetOpCellValidation)
    Public Property RndvSpreadSheetOp As DbSet(Of RndvSpreadSheetOp)
    Public Property RndvSpreadSheetOpName As DbSet(Of RndvSpreadSheetOpName)
    Public Property RndvSpreadSheetOpColumn As DbSet(Of RndvSpreadSheetOpColumn)
    Public Property RndvSpreadSheetOpRow As DbSet(Of RndvSpreadSheetOpRow)
    Public Property RndvSpreadSheetOpWs As DbSet(Of RndvSpreadSheetOpWs)
    Public Property RndvCmHs As DbSet(Of RndvCmHs)
    Public Property RndvCmHsDetails As DbSet(Of RndvCmHsDetails)
    Public Property RndvCmLang As DbSet(Of RndvCmLang)
    Public Property RndvCmRt As DbSet(Of RndvCmRt)
    Public Property RndvCmRtHsDetails As DbSet(Of RndvCmRtHsDetails)
    Public Property RndvMtCm As DbSet(Of RndvMtCm)
    Public Property RndvUsCm As DbSet(Of RndvUsCm)
    Public Property RndvCmDc As DbSet(Of RndvCmDc)
    Public Property RndvScIiDc As DbSet(Of RndvScIiDc)
    Public Property RndvScMeCellDc As DbSet(Of RndvScMeCellDc)
    Public Property RndvPlIiDc As DbSet(Of RndvPlIiDc)
    Public Property RndvRqIiDc As DbSet(Of RndvRqIiDc)
    Public Property RndvSchEvIiDc As DbSet(Of RndvSchEvIiDc)
    Public Property RndvWfIiDc As DbSet(Of RndvWfIiDc)
    Public Property RndvWsIiDc As DbSet(Of RndvWsIiDc)
    Public Property RndvSpIiDc As DbSet(Of RndvSpIiDc)
    Public Property RndvIpIeDc As DbSet(Of RndvIpIeDc)
    Public Property RndvMtCellDc As DbSet(Of RndvMtCellDc)

#End Region

#Region "Variables"

    ''' <summary>
    ''' As a Private member it is visible to every partial declaration of RnDConnection and to
    ''' nothing outside the class. A Const is copied into each use at compile time, so its value is
    ''' the same for every connection and cannot be changed at run time.
    ''' </summary>
    Private Const AccessRight_ViewUserProfileId As Integer = -4
    Private Const Z_EntityFramework_Extensions_LicenseName As String = "LICENSE_NAME_PLACEHOLDER"
    Private Const Z_EntityFramework_Extensions_LicenseKey As String = "LICENSE_KEY_PLACEHOLDER"

    ''' <summary>
    ''' Starts as Nothing. DbContext also exposes an ObjectContext through IObjectContextAdapter,
    ''' but this field is separate and holds only what is explicitly stored in it. Any member that
    ''' reads it must run after that assignment.
    ''' </summary>
    Private mObjectContext As ObjectContext

    ''' <summary>
    ''' ReadOnly, so it can be set only in its declaration or in a constructor of this class. After
    ''' construction the reference cannot be replaced, though the object it points to can still
    ''' change.
    ''' </summary>
    Private ReadOnly mDelegatesContainer As Delegates.DelegatesContainer

    ''' <summary>
    ''' Not ReadOnly, so it can be replaced after construction. It reads Nothing until first
    ''' assigned.
    ''' </summary>
    Private mLanguageCreator As DataLocalization.LanguageCreator

#End Region

#Region "SaveChanges"

#End Region

End Class
