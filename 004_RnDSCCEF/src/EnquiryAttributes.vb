' Manages the attribute rows (RndvEnAu) of a RndvEn enquiry on top of the AttributeInheriter base
' class. GetHeaders reads saved rows plus rows still pending in the change tracker, turns them
' into AttributeDTOs and fills their value lists. AddAttributes records the enquiry's RndvSp in
' _mEnquirySpec before the base PopulateAttributesFor runs. Both object-level overrides compare
' that spec with the frame, so the field must be set first. AddAttributeToDbSet creates and adds
' each new row, and GetSequenceNumber supplies its next AUSEQ. UpdateAttributes passes the new and
' old DTO lists to the base Update, and the audit overrides supply the What text.
Option Strict On
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.SCC.Enquiry
Imports RnD.BusinessLayer.Interfaces.SCC.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.SCC.EF.ModelAssemblers

Public Class EnquiryAttributes : Inherits AttributeInheriter(Of RndvEnAu, RndvEn, RndvFr, RndvFr) : Implements IEnquiryAttributes

  ''' <summary>
  ''' Set by AddAttributes and kept on the instance between calls; read by GetObjectLevelAttributes
  ''' and GetMandatoryObjectLevelAttributes.
  ''' </summary>
  Private _mEnquirySpec As RndvSp = Nothing

  ''' <summary>
  ''' Created on first use by the AttributeAssembler property.
  ''' </summary>
  Private _mAttributeAssembler As EnquiryAttributeAssembler = Nothing
  Friend Sub New(ByVal aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnDConnection))
    MyBase.New(aSession)
  End Sub

  Public Function GetHeaders(ByVal aEnquiryId As Decimal?) As IQueryable(Of AttributeDTO) Implements IEnquiryAttributes.GetHeaders
    Dim lFoundAttributes As New List(Of AttributeDTO)
    ' A query against the set returns only saved rows, ordered by AUSEQ.
    Dim lENAttributes As List(Of RndvEnAu) = (From enAu In Me.Session.Context.RndvEnAu Where enAu.EN = aEnquiryId Order By enAu.AUSEQ).ToList
    ' Rows added in this context but not yet saved are taken from the change tracker, so headers
    ' include them; they are appended after the sorted rows, not in AUSEQ order.
    Dim lAddedAttributes As IEnumerable(Of RndvEnAu) = (From x In Me.Session.Context.ChangeTracker.Entries Where x.State = EntityState.Added Select x.Entity).OfType(Of RndvEnAu)().Where(Function(x) x.EN = aEnquiryId.Value)

    lENAttributes.AddRange(lAddedAttributes)

    For Each lRndvEnAu As RndvEnAu In lENAttributes
      ' Rows whose RndvAu is Nothing produce no header.
      If lRndvEnAu.RndvAu IsNot Nothing Then
        Dim lAtr As AttributeDTO = EnquiryAttributeAssembler.RndvEnAu_DtoCompiled(lRndvEnAu)
        ' Without the RnDSuiteGMP license, CommentRequired is forced to No whatever the assembler
        ' produced.
        lAtr.CommentRequired = If(Me.Session.Licenses.RnDSuiteGMP, lAtr.CommentRequired, NullableBool.No)
        lFoundAttributes.Add(lAtr)
      End If
    Next

    ' The base FillValueList gets the same list, wrapped as a queryable, that is then returned.
    MyBase.FillValueList(lFoundAttributes.AsQueryable())

    Return lFoundAttributes.AsQueryable()
  End Function

  Friend Sub UpdateAttributes(ByVal aNewEnquiry As EnquiryFullDTO, ByVal aOldEnquiry As EnquiryFullDTO)
    ' When the base check returns False, nothing is updated.
    If MyBase.CheckAndSetNestedProperty(Of AttributeDTO)(aNewEnquiry.Attributes, aOldEnquiry.Attributes) Then
      Dim lBothNothing As Boolean = aNewEnquiry.Attributes Is Nothing AndAlso aOldEnquiry.Attributes Is Nothing
      If lBothNothing Then
        Return
      End If
      ' The enquiry entity is found by the new DTO's ID and given to the base Update with both
      ' attribute lists.
      Dim lEntity As RndvEn = Me.Session.Context.RndvEn.FindFast(Me.Session.Context, aNewEnquiry.ID)

      Dim lNewAttributes = aNewEnquiry.Attributes.ToList()
      Dim lOldAttributes = aOldEnquiry.Attributes.ToList()

      MyBase.Update(lNewAttributes, lOldAttributes, lEntity)
    End If
  End Sub

  Private Sub IEnquiryAttributes_UpdateAttributes(ByVal aNewEnquiry As EnquiryFullDTO, ByVal aOldEnquiry As EnquiryFullDTO) Implements IEnquiryAttributes.UpdateAttributes
    Me.UpdateAttributes(aNewEnquiry, aOldEnquiry)
  End Sub
  Friend Function AddAttributes(ByVal aEnquiry As RndvEn, ByVal aFrame As RndvFr, ByVal aContext As List(Of ContextKeyDTO)) As IEnumerable(Of AttributeDTO)
    ' With no spec, or a spec for a different frame, both object-level overrides return Nothing.
    _mEnquirySpec = aEnquiry.RndvSp
    Return MyBase.PopulateAttributesFor(aEnquiry, aFrame, Nothing, aContext)
  End Function
  Protected Overrides Function AddAttributeToDbSet(ByVal aAttributeToBeAssigned As AttributeInheriter(Of RndvEnAu, RndvEn, RndvFr, RndvFr).AttributeToBeAssigned, ByVal aOperationalObject As RndvEn) As AttributeDTO
    ' The new row takes the enquiry's EN, and WHAT is the description of What.Enquiry.
    Dim lRndvEnAu As New RndvEnAu With {.EN = aOperationalObject.EN, .WHAT = What.Enquiry.GetDescription()}
    ' The attribute definition is resolved from the assignment's Id and Version.
    lRndvEnAu.RndvAu = Me.Session.Context.RndvAu.FindFast(Me.Session.Context, aAttributeToBeAssigned.Id, aAttributeToBeAssigned.Version)
    ' MapTo copies the assignment's remaining values onto the row before it is added to the
    ' context.
    aAttributeToBeAssigned.MapTo(lRndvEnAu)
    Me.Session.Context.RndvEnAu.AddFast(Me.Session.Context, lRndvEnAu)
    Dim lEnAttributeDto As New AttributeDTO
    ' The DTO is built from the new row by the cached assembler and replaces the empty one created
    ' above.
    lEnAttributeDto = AttributeAssembler.Map(lRndvEnAu)
    Return lEnAttributeDto
  End Function

  ''' <summary>
  ''' Each audit override returns only a What text and does not inspect the entity.
  ''' </summary>
  Protected Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails
    Return New AttributeAuditDetails With {.What = What.AttributeAdded.GetDescription()}
  End Function

  Protected Overrides Function GetDeletedState(ByVal aEntityObject As Object) As AttributeAuditDetails
    Return New AttributeAuditDetails With {.What = What.AttributeDeleted.GetDescription()}
  End Function

  Protected Overrides Function GetLinkLevelAttributes(ByVal aConfigurationalLinkObject As RndvFr) As List(Of AttributeInheriter(Of RndvEnAu, RndvEn, RndvFr, RndvFr).AttributeToBeAssigned)
    Throw New NotImplementedException()
  End Function
  Protected Overrides Function GetMandatoryLinkLevelAttributes(aConfigurationalLinkObject As RndvFr) As List(Of AttributeInheriter(Of RndvEnAu, RndvEn, RndvFr, RndvFr).AttributeToBeAssigned)
    Throw New NotImplementedException()
  End Function

  Protected Overrides Function GetMandatoryObjectLevelAttributes(aConfigurationalObject As RndvFr) As List(Of AttributeInheriter(Of RndvEnAu, RndvEn, RndvFr, RndvFr).AttributeToBeAssigned)

    ' Example: spec FR "A" version 2 against frame "A" version 3 gives Nothing, as does a
    ' different FR.
    If _mEnquirySpec Is Nothing OrElse _mEnquirySpec.FR <> aConfigurationalObject.FR OrElse _mEnquirySpec.FR_VERSION <> aConfigurationalObject.FR_VERSION Then
      Return Nothing
    End If

    ' Only frame attributes whose definition has INHERIT_AU = ThreeState.No count as mandatory;
    ' each definition is reached through NavigableRndvFrAu.
    Dim x = (From att In aConfigurationalObject.RndvFrAu Where New NavigableRndvFrAu(Me.Session, att, False).RndvAu.INHERIT_AU = ThreeState.No)
    Dim lFoundObjectLevel As List(Of AttributeInheriter(Of RndvEnAu, RndvEn, RndvFr, RndvFr).AttributeToBeAssigned) = (From attr As RndvFrAu In x Select New AttributeInheriter(Of RndvEnAu, RndvEn, RndvFr, RndvFr).AttributeToBeAssigned(attr, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)).ToList()
    ' The base class normalizes attribute versions before the list is returned.
    MyBase.NormalizeAttributeVersions(lFoundObjectLevel)
    Return lFoundObjectLevel

  End Function

  Protected Overrides Function GetObjectLevelAttributes(aConfigurationalObject As RndvFr) As List(Of AttributeInheriter(Of RndvEnAu, RndvEn, RndvFr, RndvFr).AttributeToBeAssigned)
    If _mEnquirySpec Is Nothing OrElse _mEnquirySpec.FR <> aConfigurationalObject.FR OrElse _mEnquirySpec.FR_VERSION <> aConfigurationalObject.FR_VERSION Then
      Return Nothing
    End If

    ' Every frame attribute is taken, with no INHERIT_AU filter, so the mandatory list is a subset
    ' of this one.
    Dim lFoundObjectLevel As List(Of AttributeInheriter(Of RndvEnAu, RndvEn, RndvFr, RndvFr).AttributeToBeAssigned) = (From attr As RndvFrAu In aConfigurationalObject.RndvFrAu Select New AttributeInheriter(Of RndvEnAu, RndvEn, RndvFr, RndvFr).AttributeToBeAssigned(attr, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)).ToList()
    MyBase.NormalizeAttributeVersions(lFoundObjectLevel)
    Return lFoundObjectLevel
  End Function

  Protected Overrides Function GetSequenceNumber(ByVal aRndvEn As Model.EF.RndvEn) As Decimal
    ' Tracked rows, including unsaved ones, are merged with stored rows for the same EN. A row in
    ' both lists appears twice, which leaves Max unchanged. Example: AUSEQ 1, 2 and 5 gives 6; no
    ' rows gives 1.
    Dim lAllLoadedAttributes As List(Of RndvEnAu) = (From aX As RndvEnAu In Me.Session.Context.RndvEnAu.Local Where aX.EN = aRndvEn.EN).ToList
    lAllLoadedAttributes.AddRange((From aX In Me.Session.Context.RndvEnAu Where aX.EN = aRndvEn.EN).ToList)
    If Not lAllLoadedAttributes.Any Then
      Return 1
    Else
      Return lAllLoadedAttributes.Max(Function(aX As RndvEnAu) aX.AUSEQ) + 1
    End If
  End Function
  Protected Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails
    Return New AttributeAuditDetails With {.What = What.AttributeUpdated.GetDescription()}


  End Function

  ''' <summary>
  ''' Lazily created once and reused for every AddAttributeToDbSet call.
  ''' </summary>
  Private ReadOnly Property AttributeAssembler As EnquiryAttributeAssembler
    Get
      If _mAttributeAssembler Is Nothing Then
        _mAttributeAssembler = New EnquiryAttributeAssembler
      End If
      Return _mAttributeAssembler
    End Get
  End Property

End Class
