' Reads and orders the attributes linked to a parameter definition, identified by id and version,
' on top of the generic attribute base class. GetHeaders wraps each link row in a
' NavigableRndvPrAu to reach the attribute itself. It builds a DTO stamped with the parent id and
' version, fills value lists for the whole batch and sorts by Sequence.
' GetParameterAttributesValueList reduces the same links to id-description pairs sorted by
' description. The overrides give the audit text for added, updated and deleted links and compute
' the next attribute sequence number.
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Interfaces

Namespace ParameterDefinition

  Public Class ParameterDefinitionAttributes
    Inherits Attribute.AttributeBase(Of RndvPrAu, RndvPr)
    Implements RnD.BusinessLayer.Interfaces.IParameterDefinitionAttributes

    Friend Sub New(aSession As ISession(Of RnDConnection))
      MyBase.New(aSession)

    End Sub

#Region " Attributes "

    ''' <summary>
    ''' Gets a list of attributeDto linked to an ParameterDefinition.
    ''' </summary>
    ''' <returns>IEnumerable(Of AttributeDTO)</returns>
    Friend Function GetHeaders(aParameterDefinitionId As Decimal, aParameterDefinitionVersion As Decimal) As IEnumerable(Of AttributeDTO) Implements IParameterDefinitionAttributes.GetHeaders

      Dim lParameterDefinition = Me.Session.Context.RndvPr.FindFast(Me.Session.Context, aParameterDefinitionId, aParameterDefinitionVersion)
      Dim lAttributeListDto As New List(Of AttributeDTO)

      For Each lParameterDefinitionAttribute In lParameterDefinition.RndvPrAu
        ' The navigable wrapper resolves the attribute entity behind the link row, and that entity
        ' is combined with the link to form the DTO.
        Dim lAttr = New Navigable.NavigableRndvPrAu(Me.Session, lParameterDefinitionAttribute, True).RndvAu
        Dim lParameterDefinitionAttributeDto = GetAssociatedAttributeEntity(lAttr, lParameterDefinitionAttribute)
        ' The caller's id and version are stamped on each DTO so it can be traced back to this
        ' parameter definition.
        lParameterDefinitionAttributeDto.ParentId = aParameterDefinitionId
        lParameterDefinitionAttributeDto.ParentVersion = aParameterDefinitionVersion
        lAttributeListDto.Add(lParameterDefinitionAttributeDto)
      Next

      ' Value lists are filled once for the complete list, not per attribute inside the loop.
      FillValueList(lAttributeListDto)

      ' The result is a deferred query, so sorting by Sequence happens when the caller enumerates
      ' it.
      Return From x In lAttributeListDto Order By x.Sequence

    End Function

    ''' <summary>
    ''' Gets a list of attributes (id-description) linked to an ParameterDefinition.
    ''' </summary>
    ''' <returns>IEnumerable(Of AttributeValueListDTO)</returns>    
    Friend Function GetParameterAttributesValueList(aParameterDefinitionId As Decimal, aParameterDefinitionVersion As Decimal) As IEnumerable(Of AttributeValueListDTO) Implements IParameterDefinitionAttributes.GetParameterAttributesValueList

      Dim lParameterDefinition = Me.Session.Context.RndvPr.FindFast(Me.Session.Context, aParameterDefinitionId, aParameterDefinitionVersion)

      Dim lAttributeValueDtoList As New List(Of AttributeValueListDTO)
      For Each lParameterDefinitionAttribute In lParameterDefinition.RndvPrAu
        Dim lAu = New Navigable.NavigableRndvPrAu(Me.Session, lParameterDefinitionAttribute, True).RndvAu
        Dim lAuValueList = New AttributeValueListDTO With {.ID = lAu.AU, .Description = lAu.DESCRIPTION}
        lAttributeValueDtoList.Add(lAuValueList)
      Next

      Return From x In lAttributeValueDtoList Order By x.Description

    End Function


    Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As Attribute.AttributeAuditDetails

      Return New Attribute.AttributeAuditDetails With {.What = EnumExtensions.GetDescription(What.ParameterDefinitionAttributeChangeEx20)}

    End Function

    Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As Attribute.AttributeAuditDetails

      Return New Attribute.AttributeAuditDetails With {.What = EnumExtensions.GetDescription(What.ParameterDefinitionAttributeChangeEx18)}

    End Function

    Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As Attribute.AttributeAuditDetails

      Return New Attribute.AttributeAuditDetails With {.What = EnumExtensions.GetDescription(What.ParameterDefinitionAttributeChangeEx19)}

    End Function

    Protected Overrides Function GetSequenceNumber(aParentInstance As RndvPr) As Decimal

      ' Links tracked in memory, including added ones not yet saved, are gathered together with
      ' the stored rows. A pending addition then counts toward the maximum. A row present in both
      ' lists does not change the Max.
      Dim lAttListLocal = (From aX In Me.Session.Context.RndvPrAu.Local Where aX.PR = aParentInstance.PR AndAlso aX.VERSION = aParentInstance.VERSION).ToList
      lAttListLocal.AddRange((From aX In Me.Session.Context.RndvPrAu Where aX.PR = aParentInstance.PR AndAlso aX.VERSION = aParentInstance.VERSION).ToList)

      ' With no linked attributes the first sequence is 1.
      If Not lAttListLocal.Any Then
        Return 1
      End If

      ' Example: stored sequences 1 and 2 plus an unsaved link with sequence 3 give 4.
      Return (From aX In lAttListLocal Select aX.AUSEQ).Max + 1

    End Function

#End Region

  End Class

End Namespace
