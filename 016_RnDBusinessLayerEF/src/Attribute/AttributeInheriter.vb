' Builds the attribute rows of an operational object by inheriting attribute definitions from a
' configurational object and, when one is given, from a configurational link.
' PopulateAttributesFor picks a gathering path from the INHERIT_AU flag of the link or the object.
' That flag chooses between the full and the mandatory-only lists that subclasses supply. The
' result is filtered against optional context keys, its sequences are renumbered, and each
' attribute is handed to the subclass's AddAttributeToDbSet. AttributeToBeAssigned carries each
' definition's Id, version, value, sequence and level through these steps, while helper methods
' resolve active attribute versions and copy value-list translations through the shared session
' context.
Imports System.Data.Entity
Imports System.Runtime.CompilerServices
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Attribute
Partial Public MustInherit Class AttributeInheriter(Of TAttributeEntityType As {Class, RnD.Common.History.IAuditable, RnD.Common.Interfaces.IHasLocalizableValue, RnD.Common.Interfaces.IHasAttributeEntity(Of RndvAu), New}, TOperationalEntity As RnD.Common.IEntity, TConfigurationalLinkEntity As RnD.Common.Interfaces.IEntityWithAttributes, TConfigurationalEntity As RnD.Common.Interfaces.IEntityWithAttributes)
    Inherits AttributeBase(Of TAttributeEntityType, TOperationalEntity)

    ''' <summary>
    ''' Shared fields of a generic class exist once per closed generic type, so each attribute
    ''' entity type gets its own logger, named after that type.
    ''' </summary>
    Private Shared ReadOnly Log As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(TAttributeEntityType))

    ''' <summary>
    ''' Passes the session to the base class and takes the DbSet for TAttributeEntityType from the
    ''' session's context.
    ''' </summary>
    Public Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
        mAttributeDbSet = aSession.Context.Set(Of TAttributeEntityType)()
    End Sub

    Private Property mAttributeDbSet As DbSet(Of TAttributeEntityType) = Nothing

    ''' <summary>
    ''' The attributes each subclass gathers from its configurational link and object, all or only
    ''' the mandatory ones, and how it adds one inherited attribute to the operational object.
    ''' </summary>
    Protected MustOverride Function GetLinkLevelAttributes(aConfigurationalLinkObject As TConfigurationalLinkEntity) As List(Of AttributeToBeAssigned)
    Protected MustOverride Function GetObjectLevelAttributes(aConfigurationalObject As TConfigurationalEntity) As List(Of AttributeToBeAssigned)
    Protected MustOverride Function GetMandatoryLinkLevelAttributes(aConfigurationalLinkObject As TConfigurationalLinkEntity) As List(Of AttributeToBeAssigned)
    Protected MustOverride Function GetMandatoryObjectLevelAttributes(aConfigurationalObject As TConfigurationalEntity) As List(Of AttributeToBeAssigned)
    ''' <summary>
    ''' PopulateAttributesFor calls this once per kept attribute, after the attribute's Sequence has
    ''' been renumbered, and collects the returned DTOs in call order.
    ''' </summary>
    Protected MustOverride Function AddAttributeToDbSet(aAttributeToBeAssigned As AttributeToBeAssigned, aOperationalObject As TOperationalEntity) As AttributeDTO

    ''' <summary>
    ''' When the link is omitted, only the object's flag decides inheritance. A Nothing context
    ''' skips filtering entirely.
    ''' </summary>
    Friend Function PopulateAttributesFor(aOperationalObject As TOperationalEntity, aConfigurationalObject As TConfigurationalEntity, Optional aConfigurationalLinkObject As TConfigurationalLinkEntity = Nothing, Optional aContext As List(Of ContextKeyDTO) = Nothing) As IEnumerable(Of AttributeDTO)
        Dim allAttributesToBeAssigned As List(Of AttributeToBeAssigned)
        If aConfigurationalLinkObject Is Nothing Then
            allAttributesToBeAssigned = GatherAttributesForInheritance(aOperationalObject, aConfigurationalObject)
        Else
            allAttributesToBeAssigned = GatherAttributesForInheritance(aOperationalObject, aConfigurationalLinkObject, aConfigurationalObject)
        End If

        Dim attributesToBeAssigned As List(Of AttributeToBeAssigned)
        If aContext IsNot Nothing Then
            attributesToBeAssigned = New List(Of AttributeToBeAssigned)
            For Each attribute As AttributeToBeAssigned In allAttributesToBeAssigned
                ' An attribute is filtered only when some context key carries its Id; attributes
                ' with no such key pass through unchanged. This test ignores KeyType, while the
                ' lookup below also requires ContextKeyType.Attribute, so a key with this Id but
                ' another type causes the attribute to be dropped.
                If aContext.Any(Function(x) If(x.Key.HasValue, x.Key.Value = attribute.Id, False)) Then
                    ' SingleOrDefault throws if two Attribute keys share the Id. The attribute is
                    ' kept only when its Value equals the key's non-empty Value under a
                    ' case-sensitive String.Compare. For example, a key 7 with Value 'A' keeps
                    ' attribute 7 whose Value is 'A', and drops it when the Value is 'a' or the
                    ' key's Value is empty.
                    Dim contextKey As ContextKeyDTO = aContext.SingleOrDefault(Function(x) If(If(x.Key, 0) = attribute.Id AndAlso x.KeyType = ContextKeyType.Attribute, True, False))
                    If contextKey IsNot Nothing AndAlso Not String.IsNullOrEmpty(contextKey.Value) AndAlso
                        String.Compare(attribute.Value, contextKey.Value) = 0 Then
                        attributesToBeAssigned.Add(attribute)
                    End If
                Else
                    attributesToBeAssigned.Add(attribute)
                End If
            Next
        Else
            attributesToBeAssigned = allAttributesToBeAssigned
        End If

        Dim result As New List(Of AttributeDTO)
        ' Sequences are rewritten in place on the AttributeToBeAssigned objects and run
        ' continuously from 1 across both levels. For example, object-level attributes with
        ' Sequence 5 and 2 plus one link-level attribute with Sequence 1 become 2→1 and 5→2, and
        ' the link-level one becomes 3.
        Dim sequence As Integer = 1

        'first add all attributes defined on object level
        For Each attribute As AttributeToBeAssigned In attributesToBeAssigned.Where(Function(x) x.AssignedOnLevel = AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject).OrderBy(Function(x) x.Sequence)
            attribute.Sequence = sequence
            result.Add(AddAttributeToDbSet(attribute, aOperationalObject))
            sequence += 1
        Next

        ' Link-level attributes are numbered after all object-level ones, whatever their original
        ' Sequence.
        For Each attribute As AttributeToBeAssigned In attributesToBeAssigned.Where(Function(x) x.AssignedOnLevel = AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalLink).OrderBy(Function(x) x.Sequence)
            attribute.Sequence = sequence
            result.Add(AddAttributeToDbSet(attribute, aOperationalObject))
            sequence += 1
        Next

        Return result
    End Function

    ''' <summary>
    ''' Link definitions are appended before object definitions, so when both define the same Id,
    ''' the link's entry is kept. Yes takes all attributes of both levels and No takes only the
    ''' mandatory ones of both. NotSpecified takes the mandatory link attributes and then whatever
    ''' the object's own INHERIT_AU flag allows. Any other flag value throws a translated
    ''' BusinessException.
    ''' </summary>
    Protected Function GatherAttributesForInheritance(aOperationalObject As TOperationalEntity, aConfigurationalLinkObject As TConfigurationalLinkEntity, aConfigurationalObject As TConfigurationalEntity) As List(Of AttributeToBeAssigned)
        Dim result As New List(Of AttributeToBeAssigned)

        If aConfigurationalLinkObject.INHERIT_AU = ThreeState.Yes Then
            'get attributes defined for configurational link, then all attributes not shown (satisfying "mandatory" criterium)
            Dim linkAttributes = GetLinkLevelAttributes(aConfigurationalLinkObject)
            AppendAttributes(result, linkAttributes)

            Dim objectAttributes = GetObjectLevelAttributes(aConfigurationalObject)
            AppendAttributes(result, objectAttributes)
        ElseIf aConfigurationalLinkObject.INHERIT_AU = ThreeState.No Then
            'get attributes defined for configurational link, then all mandatory attributes not already shown
            Dim linkAttributes = GetMandatoryLinkLevelAttributes(aConfigurationalLinkObject)
            AppendAttributes(result, linkAttributes)

            Dim objectAttributes = GetMandatoryObjectLevelAttributes(aConfigurationalObject)
            AppendAttributes(result, objectAttributes)
        ElseIf aConfigurationalLinkObject.INHERIT_AU = ThreeState.NotSpecified Then
            'get attributes defined for configurational link, then all mandatory attrubutes not already shown
            Dim linkAttributes = GetMandatoryLinkLevelAttributes(aConfigurationalLinkObject)
            AppendAttributes(result, linkAttributes)

            'in this case get the optional attributes from the configurational item
            Dim configurationalAttributes As List(Of AttributeToBeAssigned)
            ' Delegating lets the object's own flag decide: Yes adds all object-level attributes,
            ' while No or NotSpecified adds only the mandatory ones.
            configurationalAttributes = GatherAttributesForInheritance(aOperationalObject, aConfigurationalObject)
            AppendAttributes(result, configurationalAttributes)
        Else
            'invalid situation, can't inherit
            Throw New BusinessException(GetTranslatedException("InheritAttributeFlagNotSet"))
        End If

        Return result
    End Function

    ''' <summary>
    ''' Uses AddRange without de-duplication, so Ids repeated in the subclass's list are all kept.
    ''' Yes returns all object-level definitions, No and NotSpecified return the mandatory ones, and
    ''' any other value throws.
    ''' </summary>
    Protected Function GatherAttributesForInheritance(aOperationalObject As TOperationalEntity, aConfigurationalObject As TConfigurationalEntity) As List(Of AttributeToBeAssigned)
        Dim result As New List(Of AttributeToBeAssigned)

        If aConfigurationalObject.INHERIT_AU = ThreeState.Yes Then
            Dim linkAttributes = GetObjectLevelAttributes(aConfigurationalObject)
            result.AddRange(linkAttributes)
        ElseIf aConfigurationalObject.INHERIT_AU = ThreeState.No OrElse
               aConfigurationalObject.INHERIT_AU = ThreeState.NotSpecified Then
            Dim mandatoryAttributes = GetMandatoryObjectLevelAttributes(aConfigurationalObject)
            result.AddRange(mandatoryAttributes)

        Else
            'invalid situation, can't inherit
            Throw New BusinessException(GetTranslatedException("InheritAttributeFlagNotSet"))
        End If

        Return result
    End Function

    Private Sub AppendAttributes(aAllAttributesToBeAssigned As List(Of AttributeToBeAssigned), aAttributeDefinitions As IEnumerable(Of AttributeToBeAssigned))

        If aAllAttributesToBeAssigned Is Nothing Then
            aAllAttributesToBeAssigned = New List(Of AttributeToBeAssigned)
            aAllAttributesToBeAssigned.AddRange(aAttributeDefinitions)
        Else
            ' Definitions of either level are only appended when no entry with the same Id exists
            ' in the list yet, so earlier entries win.
            Dim toAdd = aAttributeDefinitions.Where(Function(x) Not aAllAttributesToBeAssigned.Any(Function(y) y.Id = x.Id)).ToList
            ' ToList evaluates the filter before AddRange, so two definitions with the same Id
            ' arriving in one call are both added; only Ids already in the list are excluded.
            aAllAttributesToBeAssigned.AddRange(toAdd)
        End If

    End Sub

    ''' <summary>
    ''' Replaces each definition's Version with the active version that VersionValidator reports for
    ''' its Id and stored version. Definitions without an active version are logged and removed from
    ''' the caller's list in place.
    ''' </summary>
    Protected Sub NormalizeAttributeVersions(aAttributesToBeAssigned As List(Of AttributeToBeAssigned))
        'if one attribute definition does not have a active version, remove it from the list
        aAttributesToBeAssigned.RemoveAll(Function(x)
                                              Dim blnRemove As Boolean = False
                                              Dim version = VersionValidator.TryGetActiveVersion(Of RndvAu)(x.Id, x.Version)
                                              If version Is Nothing Then
                                                  Dim latestAu As RndvAu
                                                  ' This query only supplies a readable description
                                                  ' for the log message, taken from the attribute's
                                                  ' highest VERSION row whether or not that row is
                                                  ' active.
                                                  latestAu = Me.Session.Context.RndvAu.Where(Function(au) au.AU = x.Id).OrderByDescending(Function(y) y.VERSION).FirstOrDefault
                                                  Dim message As String = $"There is no active version for Attribute '{latestAu.SHORT_DESC}'"
                                                  Log.Error(message)
                                                  blnRemove = True
                                              Else
                                                  x.Version = version.Version
                                              End If
                                              Return blnRemove
                                          End Function)
    End Sub

    ''' <summary>
    ''' Finds the translation row for the given attribute, version and stored value. When one
    ''' exists, it is written into the entity's localizable values through
    ''' AttributeValueList.UpdateLocalizableValues as a single selected multi-language value.
    ''' </summary>
    Protected Sub TrySetValueListTranslations(aAu As Decimal, aAuVersion As Decimal, aValue As String, aListType As ValueListType, aEntityWithAu As RnD.Common.Interfaces.IHasLocalizableValue)
        Dim lang As RndvAuListLang = Nothing
        Dim format As Utilities.Format = GetFormatOf(aEntityWithAu)
        ' AndAlso binds tighter than OrElse, so a Lookup format qualifies with any list type,
        ' while FixedLengthText needs ExistingValues or List.
        If (aListType = ValueListType.ExistingValues OrElse aListType = ValueListType.List) AndAlso format = Utilities.Format.FixedLengthText OrElse format = Utilities.Format.Lookup Then
            ' With LanguageId 1, the value is matched on the base RndvAuList row, and its
            ' translation is reached through that row's SEQ. Otherwise, the value is matched
            ' directly against RndvAuListLang.VALUE.
            If LanguageCreator.LanguageId = 1 Then
                ' Local is searched first because it holds entities tracked by this context,
                ' including added ones not yet saved, which the database query below cannot
                ' return.
                Dim valueList As RndvAuList = Session.Context.RndvAuList.Local.FirstOrDefault(Function(x) x.AU = aAu AndAlso x.VALUE = aValue AndAlso x.VERSION = aAuVersion)
                'The local list had no records
                If valueList Is Nothing Then
                    valueList = Session.Context.RndvAuList.FirstOrDefault(Function(x) x.AU = aAu AndAlso x.VALUE = aValue AndAlso x.VERSION = aAuVersion)
                End If
                'The data base had the records.
                If valueList IsNot Nothing Then
                    lang = Session.Context.RndvAuListLang.Local.FirstOrDefault(Function(x) x.AU = aAu AndAlso x.SEQ = valueList.SEQ AndAlso x.VERSION = aAuVersion)
                    If lang Is Nothing Then
                        lang = Session.Context.RndvAuListLang.FirstOrDefault(Function(x) x.AU = aAu AndAlso x.SEQ = valueList.SEQ AndAlso x.VERSION = aAuVersion)
                    End If
                End If
            Else
                lang = Session.Context.RndvAuListLang.Local.FirstOrDefault(Function(x) x.AU = aAu AndAlso x.VALUE = aValue AndAlso x.VERSION = aAuVersion)
                If lang Is Nothing Then
                    lang = Session.Context.RndvAuListLang.FirstOrDefault(Function(x) x.AU = aAu AndAlso x.VALUE = aValue AndAlso x.VERSION = aAuVersion)
                End If
            End If

            If lang IsNot Nothing Then
                Dim svc = New AttributeValueList(Me.Session)
                ' The attribute definition row for this AU and version is passed along with the
                ' selected value; ValueListType.List is used whatever aListType was.
                Dim auDb As RndvAu = Session.Context.RndvAu.FindFast(Session.Context, aAu, aAuVersion)
                Dim value As New ValueListBaseDTO
                Dim list As New ValueList(Of ValueListBaseDTO)
                value.Value_S = lang.VALUE
                value.Sequence = lang.SEQ
                list.SelectedValue = value
                list.IsMultiLang = True
                svc.UpdateLocalizableValues(aEntityWithAu, auDb, list, ValueListType.List, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Takes only the first character of the entity's Format, so 'T12' yields 'T'. It falls back to
    ''' the system's default format when Format is Nothing or empty, and ConvertFormat maps that
    ''' character to the enum.
    ''' </summary>
    Private Function GetFormatOf(aEntityWithAu As RnD.Common.Interfaces.IHasLocalizableValue) As Utilities.Format
        Dim c As String = Nothing
        If Not String.IsNullOrEmpty(aEntityWithAu.Format) Then
            c = aEntityWithAu.Format.Substring(0, 1)
        Else
            c = Me.SystemConfiguration.DefaultFormat
        End If

        Return Utilities.ConversionFunctions.ConvertFormat(c)
    End Function

    ''' <summary>
    ''' Snapshot of one inheritable attribute definition, copied from its source entity so that
    ''' Sequence can be renumbered and Version replaced without changing the source. The source is
    ''' still reachable through ConfigurationalParent.
    ''' </summary>
    Public Class AttributeToBeAssigned

        Public Sub New(aAttributeEntity As RnD.Common.Interfaces.IAttributeEntity, aAssignedOnLevel As AttributeAssignmentLevel)
            Me.Id = aAttributeEntity.AU
            Me.Version = aAttributeEntity.AU_VERSION
            Me.Value = aAttributeEntity.VALUE
            Me.Sequence = aAttributeEntity.AUSEQ
            Me.ConfigurationalParent = aAttributeEntity
            Me.AssignedOnLevel = aAssignedOnLevel
        End Sub

        ''' <summary>
        ''' Decides which loop of PopulateAttributesFor numbers the attribute: object-level
        ''' attributes come first and link-level ones after.
        ''' </summary>
        Public Enum AttributeAssignmentLevel
            ConfigurationalObject
            ConfigurationalLink
        End Enum


        Public Property Id As Decimal

        Public Property Version As Decimal

        Public Property Value As String

        Public Property Sequence As Decimal

        Public Property ConfigurationalParent As RnD.Common.Interfaces.IAttributeEntity

        Public Property AssignedOnLevel As AttributeAssignmentLevel

        ''' <summary>
        ''' Copies Id, Version, Sequence and Value onto the given entity and returns that same
        ''' instance; ConfigurationalParent and AssignedOnLevel are not transferred.
        ''' </summary>
        Public Function MapTo(aAttributeEntity As RnD.Common.Interfaces.IAttributeEntity) As RnD.Common.Interfaces.IAttributeEntity
            aAttributeEntity.AU = Me.Id
            aAttributeEntity.AU_VERSION = Me.Version
            aAttributeEntity.AUSEQ = Me.Sequence
            aAttributeEntity.VALUE = Me.Value
            Return aAttributeEntity
        End Function

    End Class


End Class

End Namespace
