' Declares the entity sets that this Entity Framework 6 context exposes, one generic DbSet
' property per entity type. When the context is constructed, DbContext finds these public DbSet
' properties and assigns each one an instance, so callers can query them at once. Every set shares
' the one context's change tracker, and a single SaveChanges call writes out all of them together.
' Because the class is Partial, these members merge at compile time with any other declaration of
' RnDConnection.
Imports System.Data.Entity
Imports Z.EntityFramework.Extensions
Imports RnD.Common


Partial Public Class RnDConnection
  Inherits DbContext

#Region "Tables/Views"


  ''' <summary>
  ''' Each property is auto-implemented with a public setter, which lets DbContext assign the set
  ''' during construction. Without the setter, the type would still be part of the model, but the
  ''' property would stay Nothing unless other code filled it. Each property has the same name as
  ''' its entity type, and VB resolves that by context.
  ''' </summary>
  Public Property RndvRtPp() As DbSet(Of RndvRtPp)
  Public Property RndvUc() As DbSet(Of RndvUc)
  Public Property RndvRq() As DbSet(Of RndvRq)
  Public Property RndvRqPp() As DbSet(Of RndvRqPp)
  Public Property RndvObjects() As DbSet(Of RndvObjects)
  Public Property RndvRtAu() As DbSet(Of RndvRtAu)
  Public Property RndvWeekNr() As DbSet(Of RndvWeekNr)
  Public Property RndvYearNr() As DbSet(Of RndvYearNr)
  Public Property RndvRtIp() As DbSet(Of RndvRtIp)
  Public Property RndvIp() As DbSet(Of RndvIp)
  Public Property RndvCounter() As DbSet(Of RndvCounter)
  Public Property RndvEvRules() As DbSet(Of RndvEvRules)
  Public Property RndvEvRulesDelayed() As DbSet(Of RndvEvRulesDelayed)
  Public Property RndvEvTimed() As DbSet(Of RndvEvTimed)
  Public Property RndvIpAu() As DbSet(Of RndvIpAu)
  Public Property RndvRtIpAu() As DbSet(Of RndvRtIpAu)
  Public Property RndvUcObjectCounter() As DbSet(Of RndvUcObjectCounter)
  ''' <summary>
  ''' Listing a type here adds it to the model. The model is built on the context's first use, and
  ''' building fails if the type has no key that EF can find.
  ''' </summary>
  Public Property RndvStAu() As DbSet(Of RndvStAu)
  Public Property RndvStLo() As DbSet(Of RndvStLo)
  Public Property RndvRtLo() As DbSet(Of RndvRtLo)
  Public Property RndvIe() As DbSet(Of RndvIe)
  Public Property RndvIpIe() As DbSet(Of RndvIpIe)
  Public Property RndvRtStAu() As DbSet(Of RndvRtStAu)
  Public Property RndvStIp() As DbSet(Of RndvStIp)
  Public Property RndvStIpAu() As DbSet(Of RndvStIpAu)
  Public Property RndvSystem() As DbSet(Of RndvSystem)
  Public Property RndvLu() As DbSet(Of RndvLu)
  Public Property RndvVFormat() As DbSet(Of RndvVFormat)
  Public Property RndvPtAu() As DbSet(Of RndvPtAu)
  Public Property RndvSdAu() As DbSet(Of RndvSdAu)
  Public Property RndvPr() As DbSet(Of RndvPr)
  Public Property RndvPpAu() As DbSet(Of RndvPpAu)
  Public Property RndvScPgAu() As DbSet(Of RndvScPgAu)
  Public Property RndvStPrFreq() As DbSet(Of RndvStPrFreq)
  Public Property RndvPrMt() As DbSet(Of RndvPrMt)
  Public Property RndvStMtFreq() As DbSet(Of RndvStMtFreq)
  Public Property RndvPrAu() As DbSet(Of RndvPrAu)
  Public Property RndvPpPrAu() As DbSet(Of RndvPpPrAu)
  Public Property RndvScPaAu() As DbSet(Of RndvScPaAu)
  ''' <summary>
  ''' Queries over a set are deferred. Building LINQ against it sends nothing to the database until
  ''' the result is enumerated, or until a call such as ToList or First runs it.
  ''' </summary>
  Public Property RndvSession() As DbSet(Of RndvSession)
  Public Property RndvPpSpa() As DbSet(Of RndvPpSpa)
  Public Property RndvPpSpb() As DbSet(Of RndvPpSpb)
  Public Property RndvPpSpc() As DbSet(Of RndvPpSpc)
  Public Property RndvScPaSpa() As DbSet(Of RndvScPaSpa)
  Public Property RndvScPaSpb() As DbSet(Of RndvScPaSpb)
  Public Property RndvScPaSpc() As DbSet(Of RndvScPaSpc)
  Public Property RndvRScMe() As DbSet(Of RndvRScMe)
  Public Property RndvRScPa() As DbSet(Of RndvRScPa)
  Public Property RndvRScPaSpa() As DbSet(Of RndvRScPaSpa)
  Public Property RndvRScPaSpb() As DbSet(Of RndvRScPaSpb)
  Public Property RndvRScPaSpc() As DbSet(Of RndvRScPaSpc)
  Public Property RndvRScPg() As DbSet(Of RndvRScPg)
  Public Property RndvPrMtAu() As DbSet(Of RndvPrMtAu)
  Public Property RndvScMeAu() As DbSet(Of RndvScMeAu)
  Public Property RndvRtPpAu() As DbSet(Of RndvRtPpAu)
  Public Property RndvIeList() As DbSet(Of RndvIeList)
  Public Property RndvIeSql() As DbSet(Of RndvIeSql)
  Public Property RndvDcAu() As DbSet(Of RndvDcAu)
  ''' <summary>
  ''' Find on a set first checks entities that this context is already tracking, and goes to the
  ''' database only if none matches. So a row read earlier in the same context instance comes back
  ''' with its in-memory state.
  ''' </summary>
  Public Property RndvEv() As DbSet(Of RndvEv)
  Public Property RndvMyFaList() As DbSet(Of RndvMyFaList)
  Public Property RndvMyTkList() As DbSet(Of RndvMyTkList)
  Public Property RndvScMeCellInput() As DbSet(Of RndvScMeCellInput)
  Public Property RndvScMeCellListOutput() As DbSet(Of RndvScMeCellListOutput)
  Public Property RndvScMeCellOutput() As DbSet(Of RndvScMeCellOutput)
  Public Property RndvUnit() As DbSet(Of RndvUnit)
  Public Property RndvUnitHs() As DbSet(Of RndvUnitHs)
  Public Property RndvUnitHsDetails() As DbSet(Of RndvUnitHsDetails)
  Public Property RndvUnitLang() As DbSet(Of RndvUnitLang)
  Public Property RndvRScMeCell() As DbSet(Of RndvRScMeCell)
  Public Property RndvRScMeCellSpreadSheet() As DbSet(Of RndvRScMeCellSpreadSheet)
  Public Property RndvRScMeCellSpreadSheetCell() As DbSet(Of RndvRScMeCellSpreadSheetCell)
  Public Property RndvIeAu() As DbSet(Of RndvIeAu)
  Public Property RndvIpIeAu() As DbSet(Of RndvIpIeAu)
  Public Property RndvMtCellSql() As DbSet(Of RndvMtCellSql)
  Public Property RndvIeSpin() As DbSet(Of RndvIeSpin)
  ''' <summary>
  ''' Entities added, changed or removed through any of these sets stay pending until SaveChanges.
  ''' Discarding the context without that call drops them.
  ''' </summary>
  Public Property RndvDcAc() As DbSet(Of RndvDcAc)
  Public Property RndvIeAc() As DbSet(Of RndvIeAc)
  Public Property RndvIpAc() As DbSet(Of RndvIpAc)
  Public Property RndvMtAc() As DbSet(Of RndvMtAc)
  Public Property RndvPpAc() As DbSet(Of RndvPpAc)
  Public Property RndvPrAc() As DbSet(Of RndvPrAc)
  Public Property RndvRqAc() As DbSet(Of RndvRqAc)
  Public Property RndvRqIcAc() As DbSet(Of RndvRqIcAc)
  Public Property RndvRqIiAc() As DbSet(Of RndvRqIiAc)
  Public Property RndvRtAc() As DbSet(Of RndvRtAc)
  Public Property RndvScAc() As DbSet(Of RndvScAc)
  Public Property RndvScIcAc() As DbSet(Of RndvScIcAc)
  Public Property RndvScIiAc() As DbSet(Of RndvScIiAc)
  Public Property RndvScMeAc() As DbSet(Of RndvScMeAc)
  Public Property RndvScPaAc() As DbSet(Of RndvScPaAc)
  Public Property RndvScPgAc() As DbSet(Of RndvScPgAc)
  Public Property RndvStAc() As DbSet(Of RndvStAc)
  Public Property RndvPlAc() As DbSet(Of RndvPlAc)
  ''' <summary>
  ''' The order of these declarations does not change the mapping. A new set can go anywhere in the
  ''' region without affecting the existing ones.
  ''' </summary>
  Public Property RndvRtRt() As DbSet(Of RndvRtRt)
  Public Property RndvStSt() As DbSet(Of RndvStSt)
  Public Property RndvRtCl() As DbSet(Of RndvRtCl)
  Public Property RndvScSc() As DbSet(Of RndvScSc)
  Public Property RndvRqRq() As DbSet(Of RndvRqRq)
  Public Property RndvSpSp() As DbSet(Of RndvSpSp)
  Public Property RndvTkPref() As DbSet(Of RndvTkPref)
  ''' <summary>
  ''' Removing a property here takes its type out of the model only if no other mapped type reaches
  ''' it through a navigation property and no other model configuration refers to it.
  ''' </summary>
  Public Property RndvTkFilterExpression() As DbSet(Of RndvTkFilterExpression)

#End Region

End Class
