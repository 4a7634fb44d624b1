' Lists the attributes attached to one equipment record, identified by id and version, and
' supplies the audit labels and sequence numbers for its attribute links. GetHeaders loads the
' parent, turns each link row into an AttributeDTO stamped with the parent keys, fills value lists
' for the whole set and sorts it by sequence. GetSequenceNumber numbers a new link from both
' pending and stored rows.
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Equipment
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Attributes.Licenses
Imports RnD.Common.Enums
Imports RnD.Model.EF


Namespace Equipment
Public Class EquipmentAttributes
    Inherits AttributeBase(Of RndvEqAu, RndvEq)
    Implements IEquipmentAttributes

    <EquipmentManagementLicense>
    Friend Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub
    ''' <summary>
    ''' Builds the DTO list in memory rather than composing one database query.
    ''' </summary>
    <EquipmentManagementLicense>
    Friend Function GetHeaders(aEquipmentId As Decimal?, aEquipmentVersion As Decimal?) As IQueryable(Of AttributeDTO) Implements IEquipmentAttributes.GetHeaders
        ' The parent is located by both id and version, since a version is part of an equipment's
        ' key.
        Dim lParent = Session.Context.RndvEq.FindFast(Session.Context, aEquipmentId, aEquipmentVersion)
        Dim lResult As New List(Of AttributeDTO)
        For Each instAu In lParent.RndvEqAu
            Dim instAb = (New Navigable.NavigableRndvEqAu(Session, instAu)).RndvAu
            Dim lAttribute = GetAssociatedAttributeEntity(instAb, instAu)
            ' Stamps the requested parent keys on each DTO.
            lAttribute.ParentId = aEquipmentId
            lAttribute.ParentVersion = aEquipmentVersion
            lResult.Add(lAttribute)
        Next
        ' Value lists are filled once for the complete list, after the loop.
        FillValueList(lResult)
        ' The result is an in-memory list wrapped as IQueryable, so further operators run in
        ' memory.
        Return lResult.OrderBy(Function(x) x.Sequence).AsQueryable
    End Function

    ''' <summary>
    ''' The three audit overrides ignore the entity and differ only in the What label.
    ''' </summary>
    <ExitTracingAspect>
    Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails
        Return New AttributeAuditDetails() With {.What = What.EQ_ATTRIBUT.ToString}
    End Function
    <ExitTracingAspect>
    Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails
        Return New AttributeAuditDetails() With {.What = What.EQ_ATTRIBUT_NEW.ToString}
    End Function
    <ExitTracingAspect>
    Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails
        Return New AttributeAuditDetails() With {.What = What.EQ_ATTRIBUT_REMOVE.ToString}
    End Function

    <ExitTracingAspect>
    Protected Overrides Function GetSequenceNumber(aParentInstance As RndvEq) As Decimal

        ' Local holds tracked rows, including added ones not yet saved, so unsaved links still
        ' count.
        Dim lToBeCreated =
            (From aX In Session.Context.RndvEqAu.Local
             Where aX.EQ = aParentInstance.EQ AndAlso
             aX.VERSION = aParentInstance.VERSION).ToList

        lToBeCreated.AddRange(
            (From aX In Session.Context.RndvEqAu
             Where aX.EQ = aParentInstance.EQ AndAlso
             aX.VERSION = aParentInstance.VERSION).ToList
        )

        ' The first link of an equipment version gets 1.
        If Not lToBeCreated.Any Then
            Return 1
        End If

        ' With stored AUSEQ 1 and 2 and a pending 3, the result is 4; a row in both lists does not
        ' change the maximum.
        Return lToBeCreated.Select(Function(aX) aX.AUSEQ).Max + 1

    End Function
End Class
End Namespace
