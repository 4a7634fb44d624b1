' Exposes a database-first Entity Framework context that opens its connection either from a named
' configuration entry or from a DbConnection supplied by the caller. It refuses to build a model
' by Code First conventions, so the mapping must come from model metadata. It publishes one DbSet
' for each mapped entity type. Queries and changes go through those sets, and SaveChanges on the
' same instance writes the tracked changes together.
Imports RnD.Model.EF.History
Imports System.Data.Common
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure
Imports RnD.Common.Abstract
Imports RnD.Common.Interfaces

Partial Public Class RnDConnection
    Inherits DbContext

    ''' <summary>
    ''' Uses the configuration entry named RnDConnection. The "name=" form makes Entity Framework
    ''' throw when that entry is absent, instead of falling back to a database named by convention.
    ''' Because OnModelCreating refuses Code First, the entry must also carry model metadata, that
    ''' is, an EntityClient connection string.
    ''' </summary>
    Public Sub New()
        MyBase.New("name=RnDConnection")
    End Sub

    ''' <summary>
    ''' Passes True for contextOwnsConnection, so disposing this context also disposes aConnection,
    ''' and callers should not keep using the connection afterwards. A plain store connection
    ''' without model metadata would send Entity Framework down the Code First path, which ends in
    ''' the exception thrown by OnModelCreating.
    ''' </summary>
    Public Sub New(aConnection As DbConnection)
        MyBase.New(aConnection, True)
    End Sub

    ''' <summary>
    ''' Entity Framework calls this only while building a model by Code First conventions. Throwing
    ''' here makes any such attempt fail at once, rather than quietly producing a model that may not
    ''' match the mapped database schema.
    ''' </summary>
    Protected Overrides Sub OnModelCreating(modelBuilder As DbModelBuilder)
        Throw New UnintentionalCodeFirstException()
    End Sub

    ''' <summary>
    ''' DbContext assigns a set to each of these auto-properties when the context is constructed, so
    ''' callers can use them without creating them first. Each set belongs to this instance and its
    ''' change tracker. Entities loaded here are tracked only by this context, and another context
    ''' instance will not save their changes unless they are attached to it.
    ''' </summary>
    Public Property RndvUpTk() As DbSet(Of RndvUpTk)
    Public Property RndvUpUs() As DbSet(Of RndvUpUs)
    Public Property RndvUp() As DbSet(Of RndvUp)
    Public Property RndvUsTkPref() As DbSet(Of RndvUsTkPref)
    Public Property RndvTk() As DbSet(Of RndvTk)
    Public Property RndvOtDetails() As DbSet(Of RndvOtDetails)
    Public Property RndvCh() As DbSet(Of RndvCh)
    Public Property RndvDc() As DbSet(Of RndvDc)
    Public Property RndvPt() As DbSet(Of RndvPt)
    Public Property RndvRt() As DbSet(Of RndvRt)
    Public Property RndvPl() As DbSet(Of RndvPl)
    Public Property RndvPlSc() As DbSet(Of RndvPlSc)
    Public Property RndvPlScMeCell() As DbSet(Of RndvPlScMeCell)
    Public Property RndvSc() As DbSet(Of RndvSc)
    Public Property RndvEt() As DbSet(Of RndvEt)
    Public Property RndvEtAc() As DbSet(Of RndvEtAc)
    Public Property RndvEtHs() As DbSet(Of RndvEtHs)
    Public Property RndvEtHsDetails() As DbSet(Of RndvEtHsDetails)
    Public Property RndvSch() As DbSet(Of RndvSch)
    Public Property RndvSchAc() As DbSet(Of RndvSchAc)
    Public Property RndvSchEv() As DbSet(Of RndvSchEv)
    Public Property RndvSchEvAc() As DbSet(Of RndvSchEvAc)
    Public Property RndvSchEvHs() As DbSet(Of RndvSchEvHs)
    Public Property RndvSchEvHsDetails() As DbSet(Of RndvSchEvHsDetails)
    Public Property RndvSchEvIc() As DbSet(Of RndvSchEvIc)
    Public Property RndvSchEvIcAc() As DbSet(Of RndvSchEvIcAc)
    Public Property RndvSchEvIcHsDetails() As DbSet(Of RndvSchEvIcHsDetails)
    Public Property RndvSchEvIi() As DbSet(Of RndvSchEvIi)
    Public Property RndvSchEvIiAc() As DbSet(Of RndvSchEvIiAc)
    Public Property RndvSchEvIiHsDetails() As DbSet(Of RndvSchEvIiHsDetails)
    Public Property RndvSchEvSc() As DbSet(Of RndvSchEvSc)
    Public Property RndvSchEvTestPlan() As DbSet(Of RndvSchEvTestPlan)
    Public Property RndvSchHs() As DbSet(Of RndvSchHs)
    Public Property RndvSchHsDetails() As DbSet(Of RndvSchHsDetails)
    Public Property RndvSchGroup() As DbSet(Of RndvSchGroup)
    Public Property RndvScht() As DbSet(Of RndvScht)
    Public Property RndvSchtAc() As DbSet(Of RndvSchtAc)
    Public Property RndvSchtEt() As DbSet(Of RndvSchtEt)
    Public Property RndvSchtEtHsDetails() As DbSet(Of RndvSchtEtHsDetails)
    Public Property RndvSchtHs() As DbSet(Of RndvSchtHs)
    Public Property RndvSchtHsDetails() As DbSet(Of RndvSchtHsDetails)
    Public Property RndvEtAu() As DbSet(Of RndvEtAu)
    Public Property RndvEtAuHsDetails() As DbSet(Of RndvEtAuHsDetails)
    Public Property RndvEtAuLang() As DbSet(Of RndvEtAuLang)
    Public Property RndvEtLang() As DbSet(Of RndvEtLang)
    Public Property RndvSchAu() As DbSet(Of RndvSchAu)
    Public Property RndvSchAuHsDetails() As DbSet(Of RndvSchAuHsDetails)
    Public Property RndvSchAuLang() As DbSet(Of RndvSchAuLang)
    Public Property RndvSchEvIcLang() As DbSet(Of RndvSchEvIcLang)
    Public Property RndvSchEvIiLang() As DbSet(Of RndvSchEvIiLang)
    Public Property RndvSchLang() As DbSet(Of RndvSchLang)
    Public Property RndvSchtAu() As DbSet(Of RndvSchtAu)
    Public Property RndvSchtAuHsDetails() As DbSet(Of RndvSchtAuHsDetails)
    Public Property RndvSchtAuLang() As DbSet(Of RndvSchtAuLang)
    Public Property RndvSchtLang() As DbSet(Of RndvSchtLang)
    Public Property RndvSd() As DbSet(Of RndvSd)
    Public Property RndvSt() As DbSet(Of RndvSt)
    Public Property RndvWs() As DbSet(Of RndvWs)
    Public Property RndvScMe() As DbSet(Of RndvScMe)
    Public Property RndvSs() As DbSet(Of RndvSs)
    Public Property RndvRqIc() As DbSet(Of RndvRqIc)
    Public Property RndvRqIi() As DbSet(Of RndvRqIi)
    Public Property RndvRqSc() As DbSet(Of RndvRqSc)
    Public Property RndvAu() As DbSet(Of RndvAu)
    Public Property RndvRqAu() As DbSet(Of RndvRqAu)
    Public Property RndvRqIcAu() As DbSet(Of RndvRqIcAu)
    Public Property RndvWfSc() As DbSet(Of RndvWfSc)
    Public Property RndvScPg() As DbSet(Of RndvScPg)
    Public Property RndvScIc() As DbSet(Of RndvScIc)
    Public Property RndvScIcAu() As DbSet(Of RndvScIcAu)
    Public Property RndvScIi() As DbSet(Of RndvScIi)
    Public Property RndvScPa() As DbSet(Of RndvScPa)
    Public Property RndvLc() As DbSet(Of RndvLc)
    Public Property RndvLcAf() As DbSet(Of RndvLcAf)
    Public Property RndvLcSs() As DbSet(Of RndvLcSs)
    Public Property RndvLcAu() As DbSet(Of RndvLcAu)
    Public Property RndvLcTr() As DbSet(Of RndvLcTr)
    Public Property RndvSsWl() As DbSet(Of RndvSsWl)
    Public Property RndvScAu() As DbSet(Of RndvScAu)
    Public Property RndvScLo() As DbSet(Of RndvScLo)
    Public Property RndvRqLo() As DbSet(Of RndvRqLo)
    Public Property RndvRqPl() As DbSet(Of RndvRqPl)
    Public Property RndvMtCellList() As DbSet(Of RndvMtCellList)
    Public Property RndvMt() As DbSet(Of RndvMt)
    Public Property RndvMtAu() As DbSet(Of RndvMtAu)
    Public Property RndvMtCell() As DbSet(Of RndvMtCell)
    Public Property RndvMtCellSpin() As DbSet(Of RndvMtCellSpin)
    Public Property RndvScMeCell() As DbSet(Of RndvScMeCell)
    Public Property RndvLy() As DbSet(Of RndvLy)
    Public Property RndvLyHs() As DbSet(Of RndvLyHs)
    Public Property RndvLyHsDetails() As DbSet(Of RndvLyHsDetails)
    Public Property RndvComment() As DbSet(Of RndvComment)
    Public Property RndvRqSp() As DbSet(Of RndvRqSp)
    Public Property RndvPp() As DbSet(Of RndvPp)
    Public Property RndvPpPr() As DbSet(Of RndvPpPr)
    Public Property RndvStPp() As DbSet(Of RndvStPp)
    Public Property RndvStPpAu() As DbSet(Of RndvStPpAu)
    Public Property RndvRtSt() As DbSet(Of RndvRtSt)

    ''' <summary>
    ''' Holds the user id value zero as a Decimal. As a Private Const, it is substituted at compile
    ''' time and can be used only inside this class.
    ''' </summary>
    Private Const AccessRight_UserId_Unspecified As Decimal = 0D
    ''' <summary>
    ''' Because this field is Shared, a single value serves every RnDConnection instance in the
    ''' application domain rather than one value per context. It starts as False.
    ''' </summary>
    Private Shared mIs_Z_EntityFrameworkLicense_Initialized As Boolean = False

End Class
