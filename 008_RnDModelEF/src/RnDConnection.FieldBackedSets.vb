Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports System.Diagnostics.CodeAnalysis
Imports System.Linq.Expressions
Imports RnD.Common.CommonConstants

Partial Public Class RnDConnection
    Inherits DbContext

    ''' <summary>
    ''' Like any DbContext, an instance of this class must not be used from several threads at once,
    ''' and disposing it releases its connection. Each thread or unit of work needs its own
    ''' instance.
    ''' </summary>
    Private _RndvSpIcLang As DbSet(Of RndvSpIcLang)
    ''' <summary>
    ''' These fields start as Nothing and get their values only when the DbContext constructor calls
    ''' the matching setters. None of them has an initializer, and that matters: Visual Basic runs
    ''' instance field initializers after MyBase.New returns. Adding "= Nothing" or any other
    ''' initializer here would overwrite the set that the base constructor has just assigned, so the
    ''' property would read Nothing in every new instance.
    ''' </summary>
    Private _RndvSpIiAc As DbSet(Of RndvSpIiAc)
    Private _RndvSpIiLang As DbSet(Of RndvSpIiLang)
    Private _RndvWfIcAc As DbSet(Of RndvWfIcAc)
    Private _RndvWfIcAuLang As DbSet(Of RndvWfIcAuLang)
    Private _RndvWfIcLang As DbSet(Of RndvWfIcLang)
    Private _RndvWfIiAc As DbSet(Of RndvWfIiAc)
    Private _RndvWfIiLang As DbSet(Of RndvWfIiLang)
    Private _RndvWfHs As DbSet(Of RndvWfHs)
    Private _RndvWfHsDetails As DbSet(Of RndvWfHsDetails)
    Private _RndvWfIcAuHsDetails As DbSet(Of RndvWfIcAuHsDetails)
    Private _RndvWfIcHs As DbSet(Of RndvWfIcHs)
    Private _RndvWfIcHsDetails As DbSet(Of RndvWfIcHsDetails)
    Private _RndvWfIiHsDetails As DbSet(Of RndvWfIiHsDetails)
    Private _RndvSpHs As DbSet(Of RndvSpHs)
    Private _RndvSpHsDetails As DbSet(Of RndvSpHsDetails)
    Private _RndvSpIcAuHsDetails As DbSet(Of RndvSpIcAuHsDetails)
    Private _RndvSpIcHs As DbSet(Of RndvSpIcHs)
    ''' <summary>
    ''' The RndvFm fields follow the same pattern as the fields above. Their order in this list has
    ''' no effect, because each setter reaches its field by name and not by position. A field here
    ''' that no property reads or writes stays Nothing for the life of the context.
    ''' </summary>
    Private _RndvFmMatHs As DbSet(Of RndvFmMatHs)
    Private _RndvFmMatAuHs As DbSet(Of RndvFmMatAuHs)
    Private _RndvFmMatPriceHs As DbSet(Of RndvFmMatPriceHs)
    Private _RndvFmFavoriteHs As DbSet(Of RndvFmFavoriteHs)
    Private _RndvFmLyDetailsHs As DbSet(Of RndvFmLyDetailsHs)
    Private _RndvFmCPsHs As DbSet(Of RndvFmCPsHs)
    Private _RndvFmCompHs As DbSet(Of RndvFmCompHs)
    Private _RndvFmPsHs As DbSet(Of RndvFmPsHs)
    Private _RndvSpIcHsDetails As DbSet(Of RndvSpIcHsDetails)
    Private _RndvFmPsHsDetails As DbSet(Of RndvFmPsHsDetails)
    Private _RndvFmMatHsDetails As DbSet(Of RndvFmMatHsDetails)
    Private _RndvFmMatAuHsDetails As DbSet(Of RndvFmMatAuHsDetails)
    Private _RndvFmMatPriceHsDetails As DbSet(Of RndvFmMatPriceHsDetails)
    Private _RndvFmFavoriteHsDetails As DbSet(Of RndvFmFavoriteHsDetails)
    Private _RndvFmLyDetailsHsDetails As DbSet(Of RndvFmLyDetailsHsDetails)
    Private _RndvFmCPsHsDetails As DbSet(Of RndvFmCPsHsDetails)
    Private _RndvFmCompHsDetails As DbSet(Of RndvFmCompHsDetails)
    Private _RndvSpIiHsDetails As DbSet(Of RndvSpIiHsDetails)
    ''' <summary>
    ''' Each field's element type must match its property's DbSet type exactly. DbSet(Of A) and
    ''' DbSet(Of B) are unrelated types, so a setter paired with the wrong field after a
    ''' copy-and-paste edit fails to compile. The slip therefore shows up at build time, not as a
    ''' wrong query at run time.
    ''' </summary>
    Private _RndvStypeApproval As DbSet(Of RndvStypeApproval)
    Private _RndvStypeHs As DbSet(Of RndvStypeHs)
    Private _RndvStypeHsDetails As DbSet(Of RndvStypeHsDetails)
    Private _RndvStypeLang As DbSet(Of RndvStypeLang)
    Private _RndvSpAuHsDetails As DbSet(Of RndvSpAuHsDetails)
    Private _RndvWfAuHsDetails As DbSet(Of RndvWfAuHsDetails)
    ''' <summary>
    ''' Every set stored in these fields comes from this one context. Entities added or changed
    ''' through any of them are tracked by the same change tracker, and a single SaveChanges on this
    ''' instance writes all of those changes together in one transaction.
    ''' </summary>
    Private _RndvIpIePsDa As DbSet(Of RndvIpIePsDa)
    Private _RndvIpIePsLang As DbSet(Of RndvIpIePsLang)
    Private _RndvIpIePsAuLang As DbSet(Of RndvIpIePsAuLang)
    Private _RndvIpIePsAuHsDetails As DbSet(Of RndvIpIePsAuHsDetails)
    Private _RndvIpIePsHsDetails As DbSet(Of RndvIpIePsHsDetails)
    ''' <summary>
    ''' Only the Ppsg HsDetails sets have fields. The four plain Ppsg sets are auto-implemented
    ''' properties further down, and both kinds get their instances from the same constructor step.
    ''' </summary>
    Private _RndvSpIiPpsgRowHsDetails As DbSet(Of RndvSpIiPpsgRowHsDetails)
    Private _RndvRqIiPpsgRowHsDetails As DbSet(Of RndvRqIiPpsgRowHsDetails)
    Private _RndvSpIiPpsgCellHsDetails As DbSet(Of RndvSpIiPpsgCellHsDetails)
    Private _RndvRqIiPpsgCellHsDetails As DbSet(Of RndvRqIiPpsgCellHsDetails)
    ''' <summary>
    ''' _RndvBomImplosion has no Hs, Lang or Au companion in this class. It holds the instance
    ''' assigned during construction unless code in this class or a caller replaces it through the
    ''' public setter.
    ''' </summary>
    Private _RndvBomImplosion As DbSet(Of RndvBomImplosion)
    ''' <summary>
    ''' The plain RndvWfTp, RndvWfTpAu, RndvWfTpIp and RndvWfTpIpAu sets have no field in this list
    ''' because they are auto-implemented. Visual Basic names their hidden backing fields _RndvWfTp,
    ''' _RndvWfTpAu and so on. Declaring a field here with one of those names would clash with the
    ''' hidden field and not compile.
    ''' </summary>
    Private _RndvWfTpAc As DbSet(Of RndvWfTpAc)
    Private _RndvWfTpAuHsDetails As DbSet(Of RndvWfTpAuHsDetails)
    Private _RndvWfTpAuLang As DbSet(Of RndvWfTpAuLang)
    Private _RndvWfTpHs As DbSet(Of RndvWfTpHs)
    Private _RndvWfTpHsDetails As DbSet(Of RndvWfTpHsDetails)
    Private _RndvWfTpIpAuHsDetails As DbSet(Of RndvWfTpIpAuHsDetails)
    Private _RndvWfTpIpHs As DbSet(Of RndvWfTpIpHs)
    Private _RndvWfTpIpHsDetails As DbSet(Of RndvWfTpIpHsDetails)
    Private _RndvWfScHsDetails As DbSet(Of RndvWfScHsDetails)
    Private _RndvWfTpLang As DbSet(Of RndvWfTpLang)
    Private _RndvWfTpIpAuLang As DbSet(Of RndvWfTpIpAuLang)
    ''' <summary>
    ''' The Fr fields match the WfTp fields suffix for suffix, except that the WfTp group also has
    ''' _RndvWfScHsDetails. Each group is declared separately, so adding a set to one group does not
    ''' add it to the other.
    ''' </summary>
    Private _RndvFrAc As DbSet(Of RndvFrAc)
    Private _RndvFrAuHsDetails As DbSet(Of RndvFrAuHsDetails)
    Private _RndvFrAuLang As DbSet(Of RndvFrAuLang)
    Private _RndvFrHs As DbSet(Of RndvFrHs)
    Private _RndvFrHsDetails As DbSet(Of RndvFrHsDetails)
    Private _RndvFrIpAuHsDetails As DbSet(Of RndvFrIpAuHsDetails)
    Private _RndvFrIpHs As DbSet(Of RndvFrIpHs)
    Private _RndvFrIpHsDetails As DbSet(Of RndvFrIpHsDetails)
    Private _RndvFrLang As DbSet(Of RndvFrLang)
    Private _RndvFrIpAuLang As DbSet(Of RndvFrIpAuLang)
    ''' <summary>
    ''' Each field here belongs to exactly one property below. Entity Framework assigns properties,
    ''' not fields, so a field added without its matching property and setter is never filled.
    ''' </summary>
    Private _RndvIePp As DbSet(Of RndvIePp)

    ''' <summary>
    ''' The DbContext constructor assigns every DbSet property that has a public setter, so this Set
    ''' accessor is what fills _RndvSpIcLang. The getter returns the field as it is and creates
    ''' nothing. If the setter is removed or made non-public, this property stays Nothing, and any
    ''' query through it throws a NullReferenceException.
    ''' </summary>
    Public Property RndvSpIcLang As DbSet(Of RndvSpIcLang)
        Get
            ' The getter hands back the exact instance stored in the field. Two reads therefore
            ' return the same DbSet object, and both see the same tracked entities. After
            ' construction it returns Nothing only if a caller has assigned Nothing through the
            ' setter.
            Return _RndvSpIcLang
        End Get
        Set(value As DbSet(Of RndvSpIcLang))
            ' If a set from another RnDConnection instance is assigned here, queries through this
            ' property run against that other context. Set(Of RndvSpIcLang) on this instance still
            ' returns this context's own set.
            _RndvSpIcLang = value
        End Set
    End Property
    ''' <summary>
    ''' Setters run inside MyBase.New, before this class's field initializers and constructor body
    ''' have run. Any logic added to a setter must not read other instance fields or constructor
    ''' arguments, because they are not set yet at that point. For example, New RnDConnection()
    ''' enters the DbContext constructor, which passes Set(Of RndvSpIiAc)() to this setter; only
    ''' after that does the getter return that instance.
    ''' </summary>
    Public Property RndvSpIiAc As DbSet(Of RndvSpIiAc)
        Get
            Return _RndvSpIiAc
        End Get
        Set(value As DbSet(Of RndvSpIiAc))
            ' Assigning Nothing here does not remove RndvSpIiAc entities from the context or stop
            ' it from tracking them. It only empties this property, and Set(Of RndvSpIiAc)() still
            ' reaches the set.
            _RndvSpIiAc = value
        End Set
    End Property
    Public Property RndvSpIiLang As DbSet(Of RndvSpIiLang)
        Get
            Return _RndvSpIiLang
        End Get
        Set(value As DbSet(Of RndvSpIiLang))
            _RndvSpIiLang = value
        End Set
    End Property
    ''' <summary>
    ''' Auto-implemented properties such as this one are filled by the same constructor step as the
    ''' explicit ones, so both styles behave alike at run time. The explicit form only lets code in
    ''' this class reach the backing field directly.
    ''' </summary>
    Public Property RndvSpIc As DbSet(Of RndvSpIc)

    ''' <summary>
    ''' The Wf properties mix the explicit form with auto-implemented ones such as RndvWfIcAu and
    ''' RndvWfIc. This works because the constructor's discovery looks only at each property's DbSet
    ''' type and its public setter, not at how the property is implemented.
    ''' </summary>
    Public Property RndvWfIcAc As DbSet(Of RndvWfIcAc)
        Get
            Return _RndvWfIcAc
        End Get
        Set(value As DbSet(Of RndvWfIcAc))
            _RndvWfIcAc = value
        End Set
    End Property
    ''' <summary>
    ''' Auto-implemented: its hidden backing field is named _RndvWfIcAu, which is why it has no
    ''' entry in the field list above. To switch it to the explicit form, the auto declaration must
    ''' be replaced in the same edit that adds the field; otherwise the two names clash.
    ''' </summary>
    Public Property RndvWfIcAu As DbSet(Of RndvWfIcAu)
    Public Property RndvWfIcAuLang As DbSet(Of RndvWfIcAuLang)
        Get
            Return _RndvWfIcAuLang
        End Get
        Set(value As DbSet(Of RndvWfIcAuLang))
            _RndvWfIcAuLang = value
        End Set
    End Property
    Public Property RndvWfIcLang As DbSet(Of RndvWfIcLang)
        Get
            Return _RndvWfIcLang
        End Get
        Set(value As DbSet(Of RndvWfIcLang))
            _RndvWfIcLang = value
        End Set
    End Property
    Public Property RndvWfIiAc As DbSet(Of RndvWfIiAc)
        Get
            Return _RndvWfIiAc
        End Get
        Set(value As DbSet(Of RndvWfIiAc))
            _RndvWfIiAc = value
        End Set
    End Property
    Public Property RndvWfIiLang As DbSet(Of RndvWfIiLang)
        Get
            Return _RndvWfIiLang
        End Get
        Set(value As DbSet(Of RndvWfIiLang))
            _RndvWfIiLang = value
        End Set
    End Property
    ''' <summary>
    ''' Callers can reach the same set through Set(Of RndvWfIc)(). The property is only a typed
    ''' shortcut to that instance, and the two agree as long as nobody reassigns the property.
    ''' </summary>
    Public Property RndvWfIc As DbSet(Of RndvWfIc)

    ''' <summary>
    ''' Each Hs property below has a HsDetails partner with its own field and its own DbSet. Nothing
    ''' in this class links a pair, so each set is queried and saved on its own terms.
    ''' </summary>
    Public Property RndvWfHs As DbSet(Of RndvWfHs)
        Get
            Return _RndvWfHs
        End Get
        Set(value As DbSet(Of RndvWfHs))
            _RndvWfHs = value
        End Set
    End Property
    Public Property RndvWfHsDetails As DbSet(Of RndvWfHsDetails)
        Get
            Return _RndvWfHsDetails
        End Get
        Set(value As DbSet(Of RndvWfHsDetails))
            _RndvWfHsDetails = value
        End Set
    End Property
    Public Property RndvWfIcAuHsDetails As DbSet(Of RndvWfIcAuHsDetails)
        Get
            Return _RndvWfIcAuHsDetails
        End Get
        Set(value As DbSet(Of RndvWfIcAuHsDetails))
            _RndvWfIcAuHsDetails = value
        End Set
    End Property
    Public Property RndvWfIcHs As DbSet(Of RndvWfIcHs)
        Get
            Return _RndvWfIcHs
        End Get
        Set(value As DbSet(Of RndvWfIcHs))
            _RndvWfIcHs = value
        End Set
    End Property
    Public Property RndvWfIcHsDetails As DbSet(Of RndvWfIcHsDetails)
        Get
            Return _RndvWfIcHsDetails
        End Get
        Set(value As DbSet(Of RndvWfIcHsDetails))
            _RndvWfIcHsDetails = value
        End Set
    End Property
    Public Property RndvWfIiHsDetails As DbSet(Of RndvWfIiHsDetails)
        Get
            Return _RndvWfIiHsDetails
        End Get
        Set(value As DbSet(Of RndvWfIiHsDetails))
            _RndvWfIiHsDetails = value
        End Set
    End Property
    ''' <summary>
    ''' Discovery assigns these properties one at a time, and this class does not fix the order.
    ''' Code added to a setter that reads another DbSet property of this instance may therefore see
    ''' Nothing during construction.
    ''' </summary>
    Public Property RndvSpHs As DbSet(Of RndvSpHs)
        Get
            Return _RndvSpHs
        End Get
        Set(value As DbSet(Of RndvSpHs))
            _RndvSpHs = value
        End Set
    End Property
    Public Property RndvSpHsDetails As DbSet(Of RndvSpHsDetails)
        Get
            Return _RndvSpHsDetails
        End Get
        Set(value As DbSet(Of RndvSpHsDetails))
            _RndvSpHsDetails = value
        End Set
    End Property
    Public Property RndvSpIcAuHsDetails As DbSet(Of RndvSpIcAuHsDetails)
        Get
            Return _RndvSpIcAuHsDetails
        End Get
        Set(value As DbSet(Of RndvSpIcAuHsDetails))
            _RndvSpIcAuHsDetails = value
        End Set
    End Property
    Public Property RndvSpIcHs As DbSet(Of RndvSpIcHs)
        Get
            Return _RndvSpIcHs
        End Get
        Set(value As DbSet(Of RndvSpIcHs))
            _RndvSpIcHs = value
        End Set
    End Property

    ''' <summary>
    ''' The RndvFm properties come in two lists: the Hs sets here, and their HsDetails partners
    ''' further down after RndvSpIcHsDetails. Each list needs its own field and a property with a
    ''' public setter for every entry.
    ''' </summary>
    Public Property RndvFmMatHs As DbSet(Of RndvFmMatHs)
        Get
            Return _RndvFmMatHs
        End Get
        Set(value As DbSet(Of RndvFmMatHs))
            _RndvFmMatHs = value
        End Set
    End Property
    Public Property RndvFmMatAuHs As DbSet(Of RndvFmMatAuHs)
        Get
            Return _RndvFmMatAuHs
        End Get
        Set(value As DbSet(Of RndvFmMatAuHs))
            _RndvFmMatAuHs = value
        End Set
    End Property
    Public Property RndvFmMatPriceHs As DbSet(Of RndvFmMatPriceHs)
        Get
            Return _RndvFmMatPriceHs
        End Get
        Set(value As DbSet(Of RndvFmMatPriceHs))
            _RndvFmMatPriceHs = value
        End Set
    End Property
    Public Property RndvFmFavoriteHs As DbSet(Of RndvFmFavoriteHs)
        Get
            Return _RndvFmFavoriteHs
        End Get
        Set(value As DbSet(Of RndvFmFavoriteHs))
            _RndvFmFavoriteHs = value
        End Set
    End Property
    Public Property RndvFmLyDetailsHs As DbSet(Of RndvFmLyDetailsHs)
        Get
            Return _RndvFmLyDetailsHs
        End Get
        Set(value As DbSet(Of RndvFmLyDetailsHs))
            _RndvFmLyDetailsHs = value
        End Set
    End Property
    Public Property RndvFmCPsHs As DbSet(Of RndvFmCPsHs)
        Get
            Return _RndvFmCPsHs
        End Get
        Set(value As DbSet(Of RndvFmCPsHs))
            _RndvFmCPsHs = value
        End Set
    End Property
    Public Property RndvFmCompHs As DbSet(Of RndvFmCompHs)
        Get
            Return _RndvFmCompHs
        End Get
        Set(value As DbSet(Of RndvFmCompHs))
            _RndvFmCompHs = value
        End Set
    End Property
    Public Property RndvFmPsHs As DbSet(Of RndvFmPsHs)
        Get
            Return _RndvFmPsHs
        End Get
        Set(value As DbSet(Of RndvFmPsHs))
            _RndvFmPsHs = value
        End Set
    End Property

    ''' <summary>
    ''' RndvSpIcHsDetails sits among the Fm details even though it carries the Sp prefix. Its
    ''' position in the file has no effect on discovery, on the model or on queries.
    ''' </summary>
    Public Property RndvSpIcHsDetails As DbSet(Of RndvSpIcHsDetails)
        Get
            Return _RndvSpIcHsDetails
        End Get
        Set(value As DbSet(Of RndvSpIcHsDetails))
            _RndvSpIcHsDetails = value
        End Set
    End Property
    Public Property RndvFmPsHsDetails As DbSet(Of RndvFmPsHsDetails)
        Get
            Return _RndvFmPsHsDetails
        End Get
        Set(value As DbSet(Of RndvFmPsHsDetails))
            _RndvFmPsHsDetails = value
        End Set
    End Property
    Public Property RndvFmMatHsDetails As DbSet(Of RndvFmMatHsDetails)
        Get
            Return _RndvFmMatHsDetails
        End Get
        Set(value As DbSet(Of RndvFmMatHsDetails))
            _RndvFmMatHsDetails = value
        End Set
    End Property
    Public Property RndvFmMatAuHsDetails As DbSet(Of RndvFmMatAuHsDetails)
        Get
            Return _RndvFmMatAuHsDetails
        End Get
        Set(value As DbSet(Of RndvFmMatAuHsDetails))
            _RndvFmMatAuHsDetails = value
        End Set
    End Property
    Public Property RndvFmMatPriceHsDetails As DbSet(Of RndvFmMatPriceHsDetails)
        Get
            Return _RndvFmMatPriceHsDetails
        End Get
        Set(value As DbSet(Of RndvFmMatPriceHsDetails))
            _RndvFmMatPriceHsDetails = value
        End Set
    End Property
    Public Property RndvFmFavoriteHsDetails As DbSet(Of RndvFmFavoriteHsDetails)
        Get
            Return _RndvFmFavoriteHsDetails
        End Get
        Set(value As DbSet(Of RndvFmFavoriteHsDetails))
            _RndvFmFavoriteHsDetails = value
        End Set
    End Property
    Public Property RndvFmLyDetailsHsDetails As DbSet(Of RndvFmLyDetailsHsDetails)
        Get
            Return _RndvFmLyDetailsHsDetails
        End Get
        Set(value As DbSet(Of RndvFmLyDetailsHsDetails))
            _RndvFmLyDetailsHsDetails = value
        End Set
    End Property
    Public Property RndvFmCPsHsDetails As DbSet(Of RndvFmCPsHsDetails)
        Get
            Return _RndvFmCPsHsDetails
        End Get
        Set(value As DbSet(Of RndvFmCPsHsDetails))
            _RndvFmCPsHsDetails = value
        End Set
    End Property
    Public Property RndvFmCompHsDetails As DbSet(Of RndvFmCompHsDetails)
        Get
            Return _RndvFmCompHsDetails
        End Get
        Set(value As DbSet(Of RndvFmCompHsDetails))
            _RndvFmCompHsDetails = value
        End Set
    End Property
    Public Property RndvSpIiHsDetails As DbSet(Of RndvSpIiHsDetails)
        Get
            Return _RndvSpIiHsDetails
        End Get
        Set(value As DbSet(Of RndvSpIiHsDetails))
            _RndvSpIiHsDetails = value
        End Set
    End Property
    ''' <summary>
    ''' The Stype group mixes one auto-implemented set with four field-backed ones. Code in this
    ''' class that reads _RndvStypeApproval and its siblings directly bypasses the getters, so any
    ''' logic later added to those getters would not apply to those reads.
    ''' </summary>
    Public Property RndvStype As DbSet(Of RndvStype)
    Public Property RndvStypeApproval As DbSet(Of RndvStypeApproval)
        Get
            Return _RndvStypeApproval
        End Get
        Set(value As DbSet(Of RndvStypeApproval))
            _RndvStypeApproval = value
        End Set
    End Property
    Public Property RndvStypeHs As DbSet(Of RndvStypeHs)
        Get
            Return _RndvStypeHs
        End Get
        Set(value As DbSet(Of RndvStypeHs))
            _RndvStypeHs = value
        End Set
    End Property
    Public Property RndvStypeHsDetails As DbSet(Of RndvStypeHsDetails)
        Get
            Return _RndvStypeHsDetails
        End Get
        Set(value As DbSet(Of RndvStypeHsDetails))
            _RndvStypeHsDetails = value
        End Set
    End Property
    Public Property RndvStypeLang As DbSet(Of RndvStypeLang)
        Get
            Return _RndvStypeLang
        End Get
        Set(value As DbSet(Of RndvStypeLang))
            _RndvStypeLang = value
        End Set
    End Property
    Public Property RndvSpAuHsDetails As DbSet(Of RndvSpAuHsDetails)
        Get
            Return _RndvSpAuHsDetails
        End Get
        Set(value As DbSet(Of RndvSpAuHsDetails))
            _RndvSpAuHsDetails = value
        End Set
    End Property
    Public Property RndvWfAuHsDetails As DbSet(Of RndvWfAuHsDetails)
        Get
            Return _RndvWfAuHsDetails
        End Get
        Set(value As DbSet(Of RndvWfAuHsDetails))
            _RndvWfAuHsDetails = value
        End Set
    End Property

    ''' <summary>
    ''' RndvIpIePs and RndvIpIePsAu are auto-implemented, while the IpIePs sets from Da onward use
    ''' the fields above. Inside this class, reading _RndvIpIePsDa gives the same instance as the
    ''' RndvIpIePsDa property, because that getter adds nothing.
    ''' </summary>
    Public Property RndvIpIePs As DbSet(Of RndvIpIePs)
    Public Property RndvIpIePsAu As DbSet(Of RndvIpIePsAu)
    Public Property RndvIpIePsDa As DbSet(Of RndvIpIePsDa)
        Get
            Return _RndvIpIePsDa
        End Get
        Set(value As DbSet(Of RndvIpIePsDa))
            _RndvIpIePsDa = value
        End Set
    End Property
    Public Property RndvIpIePsLang As DbSet(Of RndvIpIePsLang)
        Get
            Return _RndvIpIePsLang
        End Get
        Set(value As DbSet(Of RndvIpIePsLang))
            _RndvIpIePsLang = value
        End Set
    End Property
    Public Property RndvIpIePsAuLang As DbSet(Of RndvIpIePsAuLang)
        Get
            Return _RndvIpIePsAuLang
        End Get
        Set(value As DbSet(Of RndvIpIePsAuLang))
            _RndvIpIePsAuLang = value
        End Set
    End Property
    Public Property RndvIpIePsAuHsDetails As DbSet(Of RndvIpIePsAuHsDetails)
        Get
            Return _RndvIpIePsAuHsDetails
        End Get
        Set(value As DbSet(Of RndvIpIePsAuHsDetails))
            _RndvIpIePsAuHsDetails = value
        End Set
    End Property
    Public Property RndvIpIePsHsDetails As DbSet(Of RndvIpIePsHsDetails)
        Get
            Return _RndvIpIePsHsDetails
        End Get
        Set(value As DbSet(Of RndvIpIePsHsDetails))
            _RndvIpIePsHsDetails = value
        End Set
    End Property

    ''' <summary>
    ''' These four Ppsg sets are auto-implemented, and their HsDetails counterparts below are
    ''' field-backed. The Sp and Rq variants are declared as separate DbSet types, so each needs its
    ''' own property, and each has its own hidden backing field.
    ''' </summary>
    Public Property RndvSpIiPpsgRow As DbSet(Of RndvSpIiPpsgRow)
    Public Property RndvRqIiPpsgRow As DbSet(Of RndvRqIiPpsgRow)
    Public Property RndvSpIiPpsgCell As DbSet(Of RndvSpIiPpsgCell)
    Public Property RndvRqIiPpsgCell As DbSet(Of RndvRqIiPpsgCell)
    Public Property RndvSpIiPpsgRowHsDetails As DbSet(Of RndvSpIiPpsgRowHsDetails)
        Get
            Return _RndvSpIiPpsgRowHsDetails
        End Get
        Set(value As DbSet(Of RndvSpIiPpsgRowHsDetails))
            _RndvSpIiPpsgRowHsDetails = value
        End Set
    End Property
    Public Property RndvRqIiPpsgRowHsDetails As DbSet(Of RndvRqIiPpsgRowHsDetails)
        Get
            Return _RndvRqIiPpsgRowHsDetails
        End Get
        Set(value As DbSet(Of RndvRqIiPpsgRowHsDetails))
            _RndvRqIiPpsgRowHsDetails = value
        End Set
    End Property
    Public Property RndvSpIiPpsgCellHsDetails As DbSet(Of RndvSpIiPpsgCellHsDetails)
        Get
            Return _RndvSpIiPpsgCellHsDetails
        End Get
        Set(value As DbSet(Of RndvSpIiPpsgCellHsDetails))
            _RndvSpIiPpsgCellHsDetails = value
        End Set
    End Property
    Public Property RndvRqIiPpsgCellHsDetails As DbSet(Of RndvRqIiPpsgCellHsDetails)
        Get
            Return _RndvRqIiPpsgCellHsDetails
        End Get
        Set(value As DbSet(Of RndvRqIiPpsgCellHsDetails))
            _RndvRqIiPpsgCellHsDetails = value
        End Set
    End Property

    ''' <summary>
    ''' Like every set here, this one is live. A LINQ query built on it runs against the database
    ''' when it is enumerated, not against rows already loaded. Its Local collection shows only the
    ''' entities this context is currently tracking.
    ''' </summary>
    Public Property RndvBomImplosion As DbSet(Of RndvBomImplosion)
        Get
            Return _RndvBomImplosion
        End Get
        Set(value As DbSet(Of RndvBomImplosion))
            _RndvBomImplosion = value
        End Set
    End Property

    ''' <summary>
    ''' RndvWfTp and RndvWfTpAu are auto-implemented and sit between field-backed WfTp properties.
    ''' Their hidden fields take the names _RndvWfTp and _RndvWfTpAu, so those names cannot be
    ''' reused for explicit fields.
    ''' </summary>
    Public Property RndvWfTp As DbSet(Of RndvWfTp)
    Public Property RndvWfTpAc As DbSet(Of RndvWfTpAc)
        Get
            Return _RndvWfTpAc
        End Get
        Set(value As DbSet(Of RndvWfTpAc))
            _RndvWfTpAc = value
        End Set
    End Property
    Public Property RndvWfTpAu As DbSet(Of RndvWfTpAu)
    Public Property RndvWfTpAuHsDetails As DbSet(Of RndvWfTpAuHsDetails)
        Get
            Return _RndvWfTpAuHsDetails
        End Get
        Set(value As DbSet(Of RndvWfTpAuHsDetails))
            _RndvWfTpAuHsDetails = value
        End Set
    End Property
    Public Property RndvWfTpAuLang As DbSet(Of RndvWfTpAuLang)
        Get
            Return _RndvWfTpAuLang
        End Get
        Set(value As DbSet(Of RndvWfTpAuLang))
            _RndvWfTpAuLang = value
        End Set
    End Property
    Public Property RndvWfTpHs As DbSet(Of RndvWfTpHs)
        Get
            Return _RndvWfTpHs
        End Get
        Set(value As DbSet(Of RndvWfTpHs))
            _RndvWfTpHs = value
        End Set
    End Property
    Public Property RndvWfTpHsDetails As DbSet(Of RndvWfTpHsDetails)
        Get
            Return _RndvWfTpHsDetails
        End Get
        Set(value As DbSet(Of RndvWfTpHsDetails))
            _RndvWfTpHsDetails = value
        End Set
    End Property
    ''' <summary>
    ''' Each stored set is tied to this context's lifetime. Once the context is disposed, the set is
    ''' still held in the property, but any query or save through it throws.
    ''' </summary>
    Public Property RndvWfTpIp As DbSet(Of RndvWfTpIp)
    Public Property RndvWfTpIpAu As DbSet(Of RndvWfTpIpAu)
    Public Property RndvWfTpIpAuHsDetails As DbSet(Of RndvWfTpIpAuHsDetails)
        Get
            Return _RndvWfTpIpAuHsDetails
        End Get
        Set(value As DbSet(Of RndvWfTpIpAuHsDetails))
            _RndvWfTpIpAuHsDetails = value
        End Set
    End Property
    Public Property RndvWfTpIpHs As DbSet(Of RndvWfTpIpHs)
        Get
            Return _RndvWfTpIpHs
        End Get
        Set(value As DbSet(Of RndvWfTpIpHs))
            _RndvWfTpIpHs = value
        End Set
    End Property
    Public Property RndvWfTpIpHsDetails As DbSet(Of RndvWfTpIpHsDetails)
        Get
            Return _RndvWfTpIpHsDetails
        End Get
        Set(value As DbSet(Of RndvWfTpIpHsDetails))
            _RndvWfTpIpHsDetails = value
        End Set
    End Property
    ''' <summary>
    ''' RndvWfScHsDetails is the one field-backed set in this group with no Fr counterpart. Removing
    ''' or renaming it affects only this property and its field.
    ''' </summary>
    Public Property RndvWfScHsDetails As DbSet(Of RndvWfScHsDetails)
        Get
            Return _RndvWfScHsDetails
        End Get
        Set(value As DbSet(Of RndvWfScHsDetails))
            _RndvWfScHsDetails = value
        End Set
    End Property
    Public Property RndvWfTpLang As DbSet(Of RndvWfTpLang)
        Get
            Return _RndvWfTpLang
        End Get
        Set(value As DbSet(Of RndvWfTpLang))
            _RndvWfTpLang = value
        End Set
    End Property
    Public Property RndvWfTpIpAuLang As DbSet(Of RndvWfTpIpAuLang)
        Get
            Return _RndvWfTpIpAuLang
        End Get
        Set(value As DbSet(Of RndvWfTpIpAuLang))
            _RndvWfTpIpAuLang = value
        End Set
    End Property

    ''' <summary>
    ''' The Fr properties repeat the WfTp layout: RndvFr, RndvFrAu, RndvFrIp and RndvFrIpAu are
    ''' auto-implemented, and the rest read and write the Fr fields above. A change in shape made to
    ''' one group has to be made in the other separately if both should stay alike.
    ''' </summary>
    Public Property RndvFr As DbSet(Of RndvFr)
    Public Property RndvFrAc As DbSet(Of RndvFrAc)
        Get
            Return _RndvFrAc
        End Get
        Set(value As DbSet(Of RndvFrAc))
            _RndvFrAc = value
        End Set
    End Property
    Public Property RndvFrAu As DbSet(Of RndvFrAu)
    Public Property RndvFrAuHsDetails As DbSet(Of RndvFrAuHsDetails)
        Get
            Return _RndvFrAuHsDetails
        End Get
        Set(value As DbSet(Of RndvFrAuHsDetails))
            _RndvFrAuHsDetails = value
        End Set
    End Property
    Public Property RndvFrAuLang As DbSet(Of RndvFrAuLang)
        Get
            Return _RndvFrAuLang
        End Get
        Set(value As DbSet(Of RndvFrAuLang))
            _RndvFrAuLang = value
        End Set
    End Property
    Public Property RndvFrHs As DbSet(Of RndvFrHs)
        Get
            Return _RndvFrHs
        End Get
        Set(value As DbSet(Of RndvFrHs))
            _RndvFrHs = value
        End Set
    End Property
    Public Property RndvFrHsDetails As DbSet(Of RndvFrHsDetails)
        Get
            Return _RndvFrHsDetails
        End Get
        Set(value As DbSet(Of RndvFrHsDetails))
            _RndvFrHsDetails = value
        End Set
    End Property
    ''' <summary>
    ''' RndvFrIp and RndvFrIpAu are auto-implemented. Their instances come from the same constructor
    ''' step that fills the field-backed RndvFrIp sets around them.
    ''' </summary>
    Public Property RndvFrIp As DbSet(Of RndvFrIp)
    Public Property RndvFrIpAu As DbSet(Of RndvFrIpAu)
    Public Property RndvFrIpAuHsDetails As DbSet(Of RndvFrIpAuHsDetails)
        Get
            Return _RndvFrIpAuHsDetails
        End Get
        Set(value As DbSet(Of RndvFrIpAuHsDetails))
            _RndvFrIpAuHsDetails = value
        End Set
    End Property
    Public Property RndvFrIpHs As DbSet(Of RndvFrIpHs)
        Get
            Return _RndvFrIpHs
        End Get
        Set(value As DbSet(Of RndvFrIpHs))
            _RndvFrIpHs = value
        End Set
    End Property
    Public Property RndvFrIpHsDetails As DbSet(Of RndvFrIpHsDetails)
        Get
            Return _RndvFrIpHsDetails
        End Get
        Set(value As DbSet(Of RndvFrIpHsDetails))
            _RndvFrIpHsDetails = value
        End Set
    End Property
    ''' <summary>
    ''' Replacing this set with one from another RnDConnection means RndvFrLang entities queried
    ''' through this property are tracked by that other context. SaveChanges on this instance then
    ''' does not write changes made to them.
    ''' </summary>
    Public Property RndvFrLang As DbSet(Of RndvFrLang)
        Get
            Return _RndvFrLang
        End Get
        Set(value As DbSet(Of RndvFrLang))
            _RndvFrLang = value
        End Set
    End Property
    Public Property RndvFrIpAuLang As DbSet(Of RndvFrIpAuLang)
        Get
            Return _RndvFrIpAuLang
        End Get
        Set(value As DbSet(Of RndvFrIpAuLang))
            _RndvFrIpAuLang = value
        End Set
    End Property

    ''' <summary>
    ''' _RndvIePp is declared apart from the other fields, after its summary. It works like every
    ''' other explicit property: this setter receives the set during construction, and the getter
    ''' returns it unchanged.
    ''' </summary>
    Public Property RndvIePp As DbSet(Of RndvIePp)
        Get
            Return _RndvIePp
        End Get
        Set(value As DbSet(Of RndvIePp))
            _RndvIePp = value
        End Set
    End Property

    ''' <summary>
    ''' RndvLoType is auto-implemented and is the only set in this class with no Hs, Lang, Au or Ac
    ''' companion. Set(Of RndvLoType)() returns the same instance unless the property has been
    ''' reassigned.
    ''' </summary>
    Public Property RndvLoType As DbSet(Of RndvLoType)

End Class
