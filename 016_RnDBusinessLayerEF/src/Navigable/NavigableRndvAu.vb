' Wraps entity records in session-bound navigator objects that lazily fetch the records they
' reference. Most classes here derive from NavigableToAttributeBase and pass their constructor
' arguments straight to it. NavigableRndvStSt, NavigableRndvPrCy and NavigableRndvPpPrAu first
' resolve a version with GetVersion and then load the referenced record with FindFast on
' Session.Context. NavigableRndvIp builds its attribute list by wrapping each of its RndvIpAu
' links in NavigableRndvIpAu. Every lazy result is cached in a private field on first access, so
' each navigator reflects the database as it was when that property was first read.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common
Imports RnD.Common.Enums
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Base



Namespace Navigable
  ''' <summary>
  ''' Like the other NavigableToAttributeBase subclasses in this file, this class adds nothing of
  ''' its own. It forwards the session, the entity and the inactive-version flag to the base
  ''' constructor, so all of its navigation comes from that base.
  ''' </summary>
  Friend Class NavigableRndvEtAu
    Inherits NavigableToAttributeBase(Of RndvEtAu)

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aEtAu As RndvEtAu, Optional ByVal aIncludeInactiveVersions As Boolean = False)
      MyBase.New(aSession, aEtAu, aIncludeInactiveVersions)
    End Sub

  End Class

  Friend Class NavigableRndvStSt
    Inherits NavigableBase(Of RndvStSt)
    Private mStChild As SampleTypeRecord
    ''' <summary>
    ''' Nullable so that "not yet resolved" is kept apart from a resolved value. A resolved version
    ''' of 0 is therefore cached too and not looked up again.
    ''' </summary>
    Private mStChildVersion As Decimal?

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aStSt As RndvStSt, Optional ByVal aIncludeInactiveVersions As Boolean = False)
      MyBase.New(aSession, aStSt, aIncludeInactiveVersions)
    End Sub

    Protected ReadOnly Property StChildVersion As Decimal
      Get
        ' GetVersion receives the child id together with the version stored on the link row. Its
        ' Decimal result becomes the version passed to FindFast in RndvStChild.
        If Not mStChildVersion.HasValue Then
          mStChildVersion = GetVersion(Of SampleTypeRecord)(mNavigableEntity.ST_CHILD, mNavigableEntity.ST_CHILD_VERSION)
        End If
        ' The implicit Decimal? to Decimal conversion is safe here, because the branch above has
        ' just assigned a value.
        Return mStChildVersion
      End Get
    End Property

    Public ReadOnly Property RndvStChild() As SampleTypeRecord
      Get
        ' Only a non-Nothing result stays cached. If FindFast finds no record, the lookup runs
        ' again on every later access.
        If mStChild Is Nothing Then
          ' Reading StChildVersion here resolves and caches the version first, so the child lookup
          ' always follows the resolve-then-find order.
          mStChild = Session.Context.RndvSt.FindFast(Session.Context, mNavigableEntity.ST_CHILD, StChildVersion)
        End If
        Return mStChild
      End Get
    End Property

  End Class

  Friend Class NavigableRndvCompAu
    Inherits NavigableToAttributeBase(Of RndvCompAu)

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aCompAu As RndvCompAu, Optional ByVal aIncludeInactiveVersions As Boolean = False)
      MyBase.New(aSession, aCompAu, aIncludeInactiveVersions)
    End Sub

  End Class


  Friend Class NavigableRndvEnIiCompAu
    Inherits NavigableToAttributeBase(Of RndvEnIiCompAu)

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aCompAu As RndvEnIiCompAu, Optional ByVal aIncludeInactiveVersions As Boolean = False)
      MyBase.New(aSession, aCompAu, aIncludeInactiveVersions)
    End Sub

  End Class

  Friend Class NavigableRndvSpIiCompAu
    Inherits NavigableToAttributeBase(Of RndvSpIiCompAu)

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aCompAu As RndvSpIiCompAu, Optional ByVal aIncludeInactiveVersions As Boolean = False)
      MyBase.New(aSession, aCompAu, aIncludeInactiveVersions)
    End Sub

  End Class

  Friend Class NavigableRndvFrAu
    Inherits NavigableToAttributeBase(Of RndvFrAu)

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aStAu As RndvFrAu, Optional ByVal aIncludeInactiveVersions As Boolean = False)
      MyBase.New(aSession, aStAu, aIncludeInactiveVersions)
    End Sub

  End Class

  Friend Class NavigableRndvFrIpAu
    Inherits NavigableToAttributeBase(Of RndvFrIpAu)

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aRndvFrIpAu As RndvFrIpAu, Optional ByVal aIncludeInactiveVersions As Boolean = False)
      MyBase.New(aSession, aRndvFrIpAu, aIncludeInactiveVersions)
    End Sub

  End Class

  Friend Class NavigableRndvEqAu
    Inherits NavigableToAttributeBase(Of RndvEqAu)

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aEqAu As RndvEqAu, Optional ByVal aIncludeInactiveVersions As Boolean = False)
      MyBase.New(aSession, aEqAu, aIncludeInactiveVersions)
    End Sub

  End Class

  Friend Class NavigableRndvEqEqTp
    Inherits NavigableBase(Of RndvEqEqTp)
    ''' <summary>
    ''' Cache for the equipment record. As with the other cached properties, it is filled on first
    ''' access only when FindFast returns a record.
    ''' </summary>
    Private mRndvEq As RndvEq

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aEqEqTp As RndvEqEqTp, Optional ByVal aIncludeInactiveVersions As Boolean = False)
      MyBase.New(aSession, aEqEqTp, aIncludeInactiveVersions)
    End Sub

    Public ReadOnly Property RndvEq() As RndvEq
      Get
        If mRndvEq Is Nothing Then
          ' Unlike the StSt and PrCy navigators, this passes the link row's own VERSION straight
          ' to FindFast without calling GetVersion. For example, a row with EQ 7 and VERSION 2
          ' loads equipment 7 at version 2.
          mRndvEq = Session.Context.RndvEq.FindFast(Session.Context, mNavigableEntity.EQ, mNavigableEntity.VERSION)
        End If
        Return mRndvEq
      End Get
    End Property

  End Class


  Friend Class NavigableRndvWpAu
    Inherits NavigableToAttributeBase(Of RndvWpAu)

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aWpAu As RndvWpAu, Optional ByVal aIncludeInactiveVersions As Boolean = False)
      MyBase.New(aSession, aWpAu, aIncludeInactiveVersions)
    End Sub

  End Class

  Friend Class NavigableRndvPrCy
    Inherits NavigableBase(Of RndvPrCy)
    ''' <summary>
    ''' Holds the RndvCy returned by RndvCy, despite its field name.
    ''' </summary>
    Private mChartType As RndvCy
    Private mCyVersion As Decimal?

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aPrCy As RndvPrCy, Optional ByVal aIncludeInactiveVerions As Boolean = False)
      MyBase.New(aSession, aPrCy, aIncludeInactiveVerions)
    End Sub

    Public ReadOnly Property RndvCy() As RndvCy
      Get
        If mChartType Is Nothing Then
          ' Reading CyVersion resolves and caches the version before the lookup. That means at
          ' most one GetVersion call per navigator, even if the FindFast lookup is repeated.
          mChartType = Session.Context.RndvCy.FindFast(Session.Context, mNavigableEntity.CY, CyVersion)
        End If
        Return mChartType
      End Get
    End Property

    Protected ReadOnly Property CyVersion() As Decimal
      Get
        If Not mCyVersion.HasValue Then
          ' Uses the stored CY_VERSION as input to GetVersion rather than as the final version.
          ' The result is what FindFast receives.
          mCyVersion = GetVersion(Of RndvCy)(mNavigableEntity.CY, mNavigableEntity.CY_VERSION)
        End If
        Return mCyVersion
      End Get
    End Property


  End Class

  Friend Class NavigableRndvCyAu
    Inherits NavigableToAttributeBase(Of RndvCyAu)

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aCyAu As RndvCyAu, Optional ByVal aIncludeInactiveVersions As Boolean = False)
      MyBase.New(aSession, aCyAu, aIncludeInactiveVersions)
    End Sub

  End Class

  Friend Class NavigableRndvWtAu
    Inherits NavigableToAttributeBase(Of RndvWtAu)

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aWtAu As RndvWtAu, Optional ByVal aIncludeInactiveVersions As Boolean = False)
      MyBase.New(aSession, aWtAu, aIncludeInactiveVersions)
    End Sub

  End Class

  Friend Class NavigableRndvIeAu
    Inherits NavigableToAttributeBase(Of RndvIeAu)

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aInfoFieldAttribute As RndvIeAu, Optional ByVal aIncludeInactiveVersions As Boolean = False)
      MyBase.New(aSession, aInfoFieldAttribute, aIncludeInactiveVersions)
    End Sub

  End Class


  Friend Class NavigableRndvIpIeAu
    Inherits NavigableToAttributeBase(Of RndvIpIeAu)

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aRndvIpIeAu As RndvIpIeAu, Optional ByVal aIncludeInactiveVersions As Boolean = False)
      MyBase.New(aSession, aRndvIpIeAu, aIncludeInactiveVersions)
    End Sub

  End Class

  Friend Class NavigableRndvMtAu
    Inherits NavigableToAttributeBase(Of RndvMtAu)

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aMethodDefinitionAttribute As RndvMtAu, Optional ByVal aIncludeInactiveVersions As Boolean = False)
      MyBase.New(aSession, aMethodDefinitionAttribute, aIncludeInactiveVersions)
    End Sub

  End Class


  Friend Class NavigableRndvLoAu
    Inherits NavigableToAttributeBase(Of RndvLoAu)

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aLoAu As RndvLoAu, Optional ByVal aIncludeInactiveVersions As Boolean = False)
      MyBase.New(aSession, aLoAu, aIncludeInactiveVersions)
    End Sub

  End Class

  Friend Class NavigableRndvIp
    Inherits BusinessObject
    ''' <summary>
    ''' Derives from BusinessObject instead of NavigableBase, so there is no mNavigableEntity or
    ''' GetVersion here. The profile record is kept in its own field.
    ''' </summary>
    Private mRndvIp As RndvIp
    Private mRndvAus As IEnumerable(Of RndvAu)

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aRndvIp As RndvIp)
      MyBase.New(aSession)
      mRndvIp = aRndvIp
    End Sub

    Public ReadOnly Property RndvAus() As IEnumerable(Of RndvAu)
      Get
        If mRndvAus Is Nothing Then
          ' Each link is wrapped in NavigableRndvIpAu with the default inactive-version flag of
          ' False. ToList materializes the list once, so repeated enumeration of RndvAus neither
          ' re-runs the query nor creates new wrappers.
          mRndvAus = (From x In mRndvIp.RndvIpAu
                     Select (New NavigableRndvIpAu(Session, x).RndvAu)).ToList
        End If
        Return mRndvAus
      End Get
    End Property

  End Class

  Friend Class NavigableRndvPpPrAu
    Inherits NavigableToAttributeBase(Of RndvPpPrAu)
    ''' <summary>
    ''' Cache for the parameter definition that RndvPr resolves. It stays Nothing, and is looked up
    ''' again, while FindFast returns nothing.
    ''' </summary>
    Private mParameterDefinition As RndvPr

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aPpPrAu As RndvPpPrAu, Optional ByVal aIncludeInactiveVersions As Boolean = False)
      MyBase.New(aSession, aPpPrAu, aIncludeInactiveVersions)
    End Sub


    Public ReadOnly Property RndvPr() As RndvPr
      Get
        If mParameterDefinition Is Nothing Then
          ' The resolved version is not cached separately, unlike StChildVersion and CyVersion. It
          ' is recomputed whenever the definition is still Nothing.
          Dim lProcessParameterAttributeValue As Decimal = GetVersion(Of RndvPr)(mNavigableEntity.PR, mNavigableEntity.PR_VERSION)
          mParameterDefinition = Session.Context.RndvPr.FindFast(Session.Context, mNavigableEntity.PR, lProcessParameterAttributeValue)
        End If
        Return mParameterDefinition
      End Get
    End Property

  End Class

  Friend Class NavigableRndvIe
    Inherits NavigableBase(Of RndvIe)

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aInfoField As RndvIe, Optional ByVal aIncludeInactiveVersions As Boolean = False)
      MyBase.New(aSession, aInfoField, aIncludeInactiveVersions)
    End Sub

    ''' <summary>
    ''' Returns the info-profile field rows that point at this info field and whose resolved field
    ''' version equals this entity's VERSION.
    ''' </summary>
    Public Function GetRndvIpIe(aInfoProfileId As Decimal, aInfoProfileVersion As Decimal) As IEnumerable(Of RndvIpIe)
      ' The first Where is applied to the context set, filtering on profile id, profile version
      ' and field id, and ToList loads the matches. The second filter runs in memory, because it
      ' calls GetVersion for each loaded row. Every loaded row must have IE_VERSION set, or .Value
      ' throws. Example: profile 5 version 2 has two rows for field 10 whose versions resolve to 1
      ' and 3. If this field's VERSION is 3, one row is returned.
      Return (From x In Session.Context.RndvIpIe.Where(Function(y) y.IP = aInfoProfileId AndAlso y.VERSION = aInfoProfileVersion AndAlso y.IE = mNavigableEntity.IE).ToList()
             Where mNavigableEntity.VERSION = GetVersion(Of RndvIe)(x.IE, x.IE_VERSION.Value)).ToList()
    End Function


  End Class

  Friend Class NavigableRndvIpAu
    Inherits NavigableToAttributeBase(Of RndvIpAu)

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aIpAu As RndvIpAu, Optional ByVal aIncludeInactiveVerions As Boolean = False)
      MyBase.New(aSession, aIpAu, aIncludeInactiveVerions)
    End Sub

  End Class

End Namespace
