' Reads and writes the attribute rows (RndvScPaAu) that hang off one parameter of a sample, each
' row keyed by SC, PG, PGNODE, PA and PANODE plus its sequence AUSEQ. Assign, update and delete
' first find the target row and throw a translated business error when it is missing. After that,
' AddAttribute or RemoveAttribute does the work, or VALUE is set directly. Reads map rows to
' AttributeDTO and fill value lists afterwards, and layout-based reads keep only attribute ids
' taken from the active task layout, cached per preference. InitAndSaveParameterAttributes
' resolves the parameter, its definition and an optional profile link, then calls
' PopulateAttributesFor, which relies on the overrides below for attributes, new rows, audit texts
' and sequence numbers.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common.Enums
Imports RnD.Common.Graph.TaskInfrastructure
Imports RnD.Common.Interfaces
Imports RnD.Common.Language
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Customizations.Interfaces
Imports RnD.BusinessLayer.EF.Layout
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.EF.Security

Namespace Sample
  ''' <summary>
  ''' The four type arguments pair the attribute row, its owning sample parameter, the
  ''' profile-parameter link and the parameter definition, and the overrides tell the base class how
  ''' to read attributes at each of those levels.
  ''' </summary>
  Public Class SampleParameterAttributes
    Inherits AttributeInheriter(Of RndvScPaAu, RndvScPa, RndvPpPr, RndvPr)
    Implements ISampleParameterAttributes

    ''' <summary>
    ''' Maps a preference to the attribute ids found in the layout; an entry is added on the first
    ''' request for that preference and reused for the life of this instance.
    ''' </summary>
    Private mHasLayoutBasedAttributes As New Dictionary(Of Preferences, List(Of Decimal))

    Friend Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection))
      MyBase.New(aSession)
    End Sub

    Friend Function AssignAttribute(aAttributeDTO As BusinessLayer.Interfaces.Model.AttributeDTO, aSC As Decimal, aPG As Decimal, aPGNODE As Decimal, aPA As Decimal, aPANODE As Decimal) As BusinessLayer.Interfaces.Model.AttributeDTO Implements ISampleParameterAttributes.AssignAttribute

      ' Only the first match is used, and nothing is added when the parameter row does not exist.
      Dim parameterSample As RndvScPa = Session.Context.RndvScPa.FirstOrDefault(Function(i) i.SC = aSC AndAlso i.PG = aPG AndAlso i.PGNODE = aPGNODE AndAlso i.PA = aPA AndAlso i.PANODE = aPANODE)
      If parameterSample Is Nothing Then Throw New RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("NoParameter")))

      AddAttribute(aAttributeDTO, parameterSample)
      Return aAttributeDTO

    End Function

    Friend Sub UpdateAttribute(aAttributeDTO As BusinessLayer.Interfaces.Model.AttributeDTO, aSC As Decimal, aPG As Decimal, aPGNODE As Decimal, aPA As Decimal, aPANODE As Decimal) Implements ISampleParameterAttributes.UpdateAttribute

      ' aAttributeDTO.Sequence must hold a value, since it selects which of the parameter's
      ' attribute rows is meant.
      Dim sampleParameterUnordered = Session.Context.RndvScPaAu.FirstOrDefault(Function(i) i.SC = aSC AndAlso i.PG = aPG AndAlso i.PGNODE = aPGNODE AndAlso i.PA = aPA AndAlso i.PANODE = aPANODE AndAlso i.AUSEQ = aAttributeDTO.Sequence.Value)
      If sampleParameterUnordered Is Nothing Then Throw New RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("NoParameterAttribute"), aAttributeDTO.ShortDescription))
      ' Only VALUE changes here; nothing is saved in this method.
      sampleParameterUnordered.VALUE = aAttributeDTO.Value

    End Sub

    Friend Sub DeleteAttribute(aAttributeDTO As BusinessLayer.Interfaces.Model.AttributeDTO, aSC As Decimal, aPG As Decimal, aPGNODE As Decimal, aPA As Decimal, aPANODE As Decimal) Implements ISampleParameterAttributes.DeleteAttribute

      ' Same key match as UpdateAttribute, so the DTO's Sequence must also be set for a delete.
      Dim sampleParameterUnordered = Session.Context.RndvScPaAu.FirstOrDefault(Function(i) i.SC = aSC AndAlso i.PG = aPG AndAlso i.PGNODE = aPGNODE AndAlso i.PA = aPA AndAlso i.PANODE = aPANODE AndAlso i.AUSEQ = aAttributeDTO.Sequence.Value)
      If sampleParameterUnordered Is Nothing Then Throw New RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("NoParameterAttribute"), aAttributeDTO.ShortDescription))

      RemoveAttribute(aAttributeDTO, sampleParameterUnordered)

    End Sub

    Friend Function GetAll(ByVal aSampleId As Decimal, aParameterGroup As Decimal, aParameterGroupNode As Decimal, aParameter As Decimal, aParameterNode As Decimal) As List(Of BusinessLayer.Interfaces.Model.AttributeDTO) Implements ISampleParameterAttributes.GetAll

      Dim attDTOList As New List(Of BusinessLayer.Interfaces.Model.AttributeDTO)
      ' Saved rows come back ordered by AUSEQ.
      Dim sampleAttributes = Session.Context.RndvScPaAu.Where(Function(i) i.SC = aSampleId AndAlso i.PG = aParameterGroup AndAlso i.PGNODE = aParameterGroupNode AndAlso i.PA = aParameter AndAlso i.PANODE = aParameterNode).OrderBy(Function(o) o.AUSEQ).ToList()
      ' Rows added in this context but not yet saved are not returned by the database query, so
      ' they are taken from the change tracker and appended after the saved rows, unsorted; e.g.
      ' saved AUSEQ 1 and 3 plus a pending 2 come out as 1, 3, 2.
      sampleAttributes.AddRange(Session.Context.ChangeTracker.Entries(Of RndvScPaAu)() _
                                      .Where(Function(x) x.State = EntityState.Added AndAlso
                                                        x.Entity.SC = aSampleId AndAlso
                                                        x.Entity.PG = aParameterGroup AndAlso
                                                        x.Entity.PGNODE = aParameterGroupNode AndAlso
                                                        x.Entity.PA = aParameter AndAlso
                                                        x.Entity.PANODE = aParameterNode) _
                                      .Select(Function(x) x.Entity))

      For Each att In sampleAttributes
        ' Rows whose attribute definition is not loaded are left out of the result.
        If att.RndvAu IsNot Nothing Then
          Dim AttributeDTO As BusinessLayer.Interfaces.Model.AttributeDTO = CustomMapper.RndvScPaAu_DtoCompiled(att)
          ' With the GMP license the mapped CommentRequired is kept; without it every returned
          ' attribute requires a comment.
          AttributeDTO.CommentRequired = If(Session.Licenses.RnDSuiteGMP, AttributeDTO.CommentRequired, NullableBool.True)
          ' Format comes from the attribute definition rather than from the mapped row, and it is
          ' set before the value is formatted.
          AttributeDTO.Format = att.RndvAu.FORMAT
          AttributeDTO = FormatAttributeValueIfPossible(AttributeDTO)
          attDTOList.Add(AttributeDTO)
        End If
      Next

      ' Value lists are filled once for the whole list after every row is mapped.
      FillValueList(attDTOList)

      Return attDTOList

    End Function

    Friend Function GetLayoutBasedAttributes(aSample As Decimal, aParameterGroup As Decimal, aParameterGroupNode As Decimal, aParameter As Decimal, aParameterNode As Decimal) As List(Of BusinessLayer.Interfaces.Model.AttributeDTO) Implements ISampleParameterAttributes.GetLayoutBasedAttributes

      Dim attDTOList As New List(Of BusinessLayer.Interfaces.Model.AttributeDTO)

      ' SingleOrDefault gives the default when no active task row matches and throws when more
      ' than one does.
      Dim layoutVersion = (From tk In Session.Context.RndvTk
                   Where tk.TK.ToString.Equals(Session.Task.Task) AndAlso
                         tk.TK_TP.Equals(Session.Task.TaskType) AndAlso
                         tk.ACTIVE = NullableBool.True
                   Select tk.VERSION).SingleOrDefault

      ' Lists the preference names stored for that task and layout version.
      Dim preference = (From tk In Session.Context.RndvTkPref
                Where tk.TK.ToString.Equals(Session.Task.Task) AndAlso
                      tk.VERSION.Equals(layoutVersion)
                Select tk.PREF_NAME)

      ' When QuickCreateAttributes is among the preference names its attribute ids are used;
      ' otherwise those of DefaultAttributes.
      Dim preferenceAttributeIds = If(preference IsNot Nothing AndAlso preference.Contains(Preferences.QuickCreateAttributes.ToString), _
                                      GetLayoutBasedAttributeIds(Preferences.QuickCreateAttributes), GetLayoutBasedAttributeIds(Preferences.DefaultAttributes))

      ' Unlike GetAll, pending rows from the change tracker are not included and no Format or
      ' value formatting is applied.
      Dim sampleAttributes = Session.Context.RndvScPaAu.Where(Function(i) i.SC = aSample AndAlso i.PG = aParameterGroup AndAlso i.PGNODE = aParameterGroupNode _
           AndAlso i.PA = aParameter AndAlso i.PANODE = aParameterNode AndAlso preferenceAttributeIds.Contains(i.AU)) _
           .OrderBy(Function(o) o.AUSEQ).ToList()

      For Each att In sampleAttributes
        If att.RndvAu IsNot Nothing Then
          Dim AttributeDTO As BusinessLayer.Interfaces.Model.AttributeDTO = CustomMapper.RndvScPaAu_DtoCompiled(att)
          AttributeDTO.CommentRequired = If(Session.Licenses.RnDSuiteGMP, AttributeDTO.CommentRequired, NullableBool.True)
          attDTOList.Add(AttributeDTO)
        End If
      Next

      FillValueList(attDTOList)

      Return attDTOList

    End Function

    ''' <summary>
    ''' Checks existence only, with Any in the database; all five key values on aDto must be set,
    ''' and the default preference All is passed on to the layout lookup as its name.
    ''' </summary>
    Friend Function HasLayoutBasedAttributes(aDto As BusinessLayer.Interfaces.Model.ParameterFullDTO, Optional aPreference As Preferences = Preferences.All) As Boolean Implements ISampleParameterAttributes.HasLayoutBasedAttributes

      Dim preferenceAttributeIds = GetLayoutBasedAttributeIds(aPreference)
      Dim layoutBasedAttributesExist = Session.Context.RndvScPaAu.Any(Function(i) i.SC = aDto.SampleId.Value AndAlso i.PG = aDto.ParameterGroup.Value AndAlso i.PGNODE = aDto.ParameterGroupNode.Value _
           AndAlso i.PA = aDto.Parameter.Value AndAlso i.PANODE = aDto.ParameterNode.Value AndAlso preferenceAttributeIds.Contains(i.AU))
      Return layoutBasedAttributesExist
    End Function

    Friend Function InitAndSaveParameterAttributes(aParameterStub As EF.Stubs.ParameterStub) As IEnumerable(Of BusinessLayer.Interfaces.Model.AttributeDTO)

      ' A negative parameter id returns an empty list without any lookups.
      If aParameterStub.Parameter < 0 Then Return New List(Of BusinessLayer.Interfaces.Model.AttributeDTO)
      Dim parameterSample = Session.Context.RndvScPa.FindFast(Session.Context, aParameterStub.SampleId, aParameterStub.ParameterGroup, aParameterStub.ParameterGroupNode, aParameterStub.Parameter, aParameterStub.ParameterNode)
      Dim definitionVersion = Session.Context.RndvPr.FindFast(Session.Context, aParameterStub.ParameterDefinition, aParameterStub.ParameterDefinitionVersion)
      Dim profileParameter As RndvPpPr = Nothing
      ' The profile link is looked up only when the stub has a Sequence; otherwise Nothing goes to
      ' PopulateAttributesFor.
      If aParameterStub.Sequence IsNot Nothing Then profileParameter = Session.Context.RndvPpPr.FindFast(Session.Context, aParameterStub.ParameterGroup, aParameterStub.ParameterProfileVersion, aParameterStub.Context, aParameterStub.ContextKey1,
                                                                                                          aParameterStub.ContextKey2, aParameterStub.ContextKey3, aParameterStub.ContextKey4, aParameterStub.ContextKey5,
                                                                                                          aParameterStub.Parameter, aParameterStub.Sequence)
      Return PopulateAttributesFor(parameterSample, definitionVersion, profileParameter, Nothing)

    End Function

    ''' <summary>
    ''' Reads the attribute rows of the profile-parameter link through a navigable wrapper and tags
    ''' each as link level before NormalizeAttributeVersions is applied.
    ''' </summary>
    Protected Overrides Function GetLinkLevelAttributes(aConfigurationalLinkObject As RndvPpPr) As List(Of AttributeToBeAssigned)

      Dim attributesToBeAssigned As List(Of AttributeToBeAssigned) = (From att In (New Navigable.NavigableRndvPpPr(Session, aConfigurationalLinkObject, False)).RndvPpPrAu
                                        Select New AttributeToBeAssigned(att, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalLink)).ToList

      NormalizeAttributeVersions(attributesToBeAssigned)

      Return attributesToBeAssigned

    End Function

    ''' <summary>
    ''' Object-level attributes come straight from the definition's RndvPrAu collection and are
    ''' tagged as object level.
    ''' </summary>
    Protected Overrides Function GetObjectLevelAttributes(aConfigurationalObject As RndvPr) As List(Of AttributeToBeAssigned)

      Dim attributesToBeAssigned As List(Of AttributeToBeAssigned) = (From att In aConfigurationalObject.RndvPrAu
                                        Select New AttributeToBeAssigned(att, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)).ToList

      NormalizeAttributeVersions(attributesToBeAssigned)

      Return attributesToBeAssigned

    End Function

    ''' <summary>
    ''' Mandatory link-level attributes are those whose attribute definition has INHERIT_AU set to
    ''' Yes.
    ''' </summary>
    Protected Overrides Function GetMandatoryLinkLevelAttributes(aConfigurationalLinkObject As RndvPpPr) As List(Of AttributeToBeAssigned)

      Dim attributesToBeAssigned As List(Of AttributeToBeAssigned) = (From att In (New Navigable.NavigableRndvPpPr(Session, aConfigurationalLinkObject, False)).RndvPpPrAu
                                        Where New Navigable.NavigableRndvPpPrAu(Session, att, False).RndvAu.INHERIT_AU = ThreeState.Yes
                                        Select New AttributeToBeAssigned(att, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalLink)).ToList

      NormalizeAttributeVersions(attributesToBeAssigned)

      Return attributesToBeAssigned

    End Function

    Protected Overrides Function GetMandatoryObjectLevelAttributes(aConfigurationalObject As RndvPr) As List(Of AttributeToBeAssigned)

      ' The null-conditional makes the comparison Nothing when the attribute definition is
      ' missing, and If(..., False) then treats that row as not mandatory.
      Dim attributesToBeAssigned As List(Of AttributeToBeAssigned) = (From att In aConfigurationalObject.RndvPrAu
                                        Where If(New Navigable.NavigableRndvPrAu(Session, att, False).RndvAu?.INHERIT_AU = ThreeState.Yes, False)
                                        Select New AttributeToBeAssigned(att, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)).ToList

      NormalizeAttributeVersions(attributesToBeAssigned)

      Return attributesToBeAssigned

    End Function

    ''' <summary>
    ''' Creates a row under the given sample parameter by copying its five key parts, setting the
    ''' added-audit text and the language delegate, then returns a DTO mapped from that new row.
    ''' </summary>
    Protected Overrides Function AddAttributeToDbSet(aAttributeToBeAssigned As AttributeToBeAssigned, aOperationalObject As RndvScPa) As BusinessLayer.Interfaces.Model.AttributeDTO

      Dim newAttribute As New RndvScPaAu With {
                                              .SC = aOperationalObject.SC,
                                              .PG = aOperationalObject.PG,
                                              .PGNODE = aOperationalObject.PGNODE,
                                              .PA = aOperationalObject.PA,
                                              .PANODE = aOperationalObject.PANODE,
                                              .WHAT = EnumExtensions.GetDescription(What.ParameterAttributeAdded),
                                              .AddLanguageInstanceDelegate = AddressOf LanguageCreator.UpdateLanguageInstance}

      ' The attribute definition is fetched by the Id and Version of the attribute being assigned.
      Dim RndvAu = Session.Context.RndvAu.FindFast(Session.Context, aAttributeToBeAssigned.Id, aAttributeToBeAssigned.Version)
      newAttribute.RndvAu = RndvAu
      ' MapTo must run before the translation step, because that step reads AU, AU_VERSION and
      ' VALUE from the mapped row.
      aAttributeToBeAssigned.MapTo(newAttribute)
      TrySetValueListTranslations(newAttribute.AU, newAttribute.AU_VERSION, newAttribute.VALUE, RndvAu.VALUE_LIST_TP, newAttribute)
      Session.Context.RndvScPaAu.AddFast(Session.Context, newAttribute)

      ' The configurational parent is attached after the row is added to the set.
      newAttribute.OverridableParentView = aAttributeToBeAssigned.ConfigurationalParent

      Dim sampleDTO As New BusinessLayer.Interfaces.Model.AttributeDTO
      CustomMapper.Map(newAttribute, sampleDTO)
      Return sampleDTO

    End Function

    ''' <summary>
    ''' Each of the three audit methods returns only the What text for its kind of change, whatever
    ''' entity is passed.
    ''' </summary>
    Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails

      Return New AttributeAuditDetails With {
                                              .What = EnumExtensions.GetDescription(What.SampleParameterAttributeUpdated)
                                            }

    End Function

    Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails

      Return New AttributeAuditDetails With {
                                              .What = EnumExtensions.GetDescription(What.SampleParameterAttributeAdded)
                                            }

    End Function

    Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails

      Return New AttributeAuditDetails With {
                                              .What = EnumExtensions.GetDescription(What.SampleParameterAttributeRemoved)
                                            }

    End Function

    ''' <summary>
    ''' The next AUSEQ is one more than the highest found among tracked rows (Local, which includes
    ''' unsaved ones) and saved rows of the same sample, filtered by SC only; e.g. AUSEQ 1, 2 and 5
    ''' give 6, and no rows give 1.
    ''' </summary>
    Protected Overrides Function GetSequenceNumber(aParentInstance As RndvScPa) As Decimal

      Dim attributesForParameter As List(Of RndvScPaAu) = (From aX In Session.Context.RndvScPaAu.Local Where aX.SC = aParentInstance.SC).ToList
      ' A row present in both Local and the database appears twice, which does not change the
      ' maximum.
      attributesForParameter.AddRange(
        (From aX In Session.Context.RndvScPaAu Where aX.SC = aParentInstance.SC).ToList)
      If Not attributesForParameter.Any Then
        Return 1
      Else
        Return attributesForParameter.Select(Function(aX) aX.AUSEQ).Max + 1
      End If

    End Function

    ''' <summary>
    ''' Only reports whether the text parses as a Decimal with the current culture; the parsed
    ''' number is discarded.
    ''' </summary>
    Private Function TryParseDecimal(aNumber As String) As Boolean

      Dim numberResult As Decimal

      Return Decimal.TryParse(aNumber, numberResult)

    End Function

    ''' <summary>
    ''' Returns the cached ids for the preference, or builds them once from the details of the
    ''' active task's layout, keyed by layout name and preference name.
    ''' </summary>
    Private Function GetLayoutBasedAttributeIds(Optional aPreference As Preferences = Preferences.DefaultAttributes) As List(Of Decimal)

      Dim layoutAttributeIds As List(Of Decimal)

      If mHasLayoutBasedAttributes.ContainsKey(aPreference) Then
        layoutAttributeIds = mHasLayoutBasedAttributes(aPreference)
      Else
        ' The layout name is the SHORT_DESC of the single active task row for the session's task
        ' and task type.
        Dim layoutName = (From tk In Session.Context.RndvTk
                          Where tk.TK.ToString.Equals(Session.Task.Task) AndAlso
                                tk.TK_TP.Equals(Session.Task.TaskType) AndAlso
                                tk.ACTIVE = NullableBool.True
                          Select tk.SHORT_DESC).SingleOrDefault

        Dim layoutDetails = New Layout.Layout(Session).GetLayoutDetailsForTaskType(Session.Task.TaskType, layoutName, aPreference.ToString)

        ' Keeps details whose ComputedPropertyType is 5 and whose selector parses as a Decimal;
        ' e.g. selectors "12", "abc" and "7" give the ids 12 and 7.
        mHasLayoutBasedAttributes.Add(aPreference, (From ly In layoutDetails
                                                    Where ly.ComputedPropertyType = 5 AndAlso TryParseDecimal(ly.ComputedPropertySelector)
                                                    Select Decimal.Parse(ly.ComputedPropertySelector)).ToList)

        layoutAttributeIds = mHasLayoutBasedAttributes(aPreference)
      End If

      Return layoutAttributeIds

    End Function

  End Class

End Namespace
