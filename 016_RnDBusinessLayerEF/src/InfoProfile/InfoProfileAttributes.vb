' Reads and audits the attributes linked to an info profile, specialising AttributeBase for
' RndvIpAu link rows under an RndvIp parent. GetHeaders walks the profile's link rows and resolves
' each to its RndvAu attribute through a navigable wrapper. It builds a DTO for each, tags it with
' the requested parent, fills the value lists and returns the DTOs ordered by Sequence. The
' overrides give the base class audit descriptions and the next link sequence number.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Attribute
Namespace InfoProfile
  Public Class InfoProfileAttributes
    Inherits AttributeBase(Of RndvIpAu, RndvIp)
    Implements BusinessLayer.Interfaces.IInfoProfileAttributes

#Region "Constructors & Destructors"

    Friend Sub New(aSession As ISession(Of RnDConnection))
      MyBase.New(aSession)
    End Sub

#End Region

#Region "Public Methods"
#Region "Header"

    Friend Function GetHeaders(aInfoProfileId As Decimal, aInfoProfileVersion As Decimal) As IEnumerable(Of BusinessLayer.Interfaces.Model.AttributeDTO) _
    Implements BusinessLayer.Interfaces.IInfoProfileAttributes.GetHeaders
      Dim lInfoProfile = Session.Context.RndvIp.FindFast(Session.Context, aInfoProfileId, aInfoProfileVersion)
      Dim lAttributeDTOs As New List(Of BusinessLayer.Interfaces.Model.AttributeDTO)
      ' An unknown profile gives an empty list, not an exception.
      If lInfoProfile Is Nothing Then Return lAttributeDTOs
      For Each lInfoProfileAttribute In lInfoProfile.RndvIpAu
        Dim lAttribute = (New Navigable.NavigableRndvIpAu(Me.Session, lInfoProfileAttribute, True)).RndvAu
        Dim lAttributeDTO As BusinessLayer.Interfaces.Model.AttributeDTO = GetAssociatedAttributeEntity(lAttribute, lInfoProfileAttribute)
        ' Each DTO is tagged with the id and version the caller asked for.
        lAttributeDTO.ParentId = aInfoProfileId
        lAttributeDTO.ParentVersion = aInfoProfileVersion
        lAttributeDTOs.Add(lAttributeDTO)
      Next

      ' Value lists are filled once for the whole batch, before sorting.
      FillValueList(lAttributeDTOs)

      ' Sorted ascending by Sequence and returned as a deferred IEnumerable.
      Return lAttributeDTOs.OrderBy(Function(x) x.Sequence)
    End Function

#End Region
#End Region

    ''' <summary>
    ''' These three overrides ignore aEntityObject and set only the What text for the audit entry.
    ''' </summary>
    Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails
      Return New AttributeAuditDetails With {.What = Global.RnD.Common.Enums.What.InfoProfileAttributeUpdated.GetDescription()}
    End Function

    Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails
      Return New AttributeAuditDetails With {.What = Global.RnD.Common.Enums.What.InfoProfileAttributeAdded.GetDescription()}
    End Function

    Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails
      Return New AttributeAuditDetails With {.What = Global.RnD.Common.Enums.What.InfoProfileAttributeDeleted.GetDescription()}
    End Function

    Protected Overrides Function GetSequenceNumber(aParentInstance As RndvIp) As Decimal
      ' Takes rows tracked in this context, including added but unsaved links, then adds the
      ' stored rows. A row that is both tracked and stored appears twice, which leaves Max
      ' unchanged.
      Dim lIpAddedInAudit = Session.Context.RndvIpAu.Local.Where(Function(aX) aX.IP = aParentInstance.IP AndAlso aX.VERSION = aParentInstance.VERSION).ToList
      lIpAddedInAudit.AddRange(Session.Context.RndvIpAu.Where(Function(aX) aX.IP = aParentInstance.IP AndAlso aX.VERSION = aParentInstance.VERSION).ToList)
      ' With no links at all, numbering starts at 1.
      If Not lIpAddedInAudit.Any() Then Return 1
      ' Example: stored AUSEQ values 1 and 2 plus an unsaved link with 3 give 4.
      Return lIpAddedInAudit.Select(Function(aX) aX.AUSEQ).Max + 1
    End Function

  End Class
End Namespace
