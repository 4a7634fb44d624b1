' Builds the attribute list of one component version and gives the shared attribute base class the
' component-specific parts it needs. GetHeaders loads the component, resolves each attached
' attribute through its link row and maps it to an AttributeDTO. The DTO carries the component's
' identity and the link's sequence and value. GetFull is the same read with value lists filled.
' The overrides return the audit descriptions for update, add and delete, and the next free link
' sequence.
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.Interfaces.Belmebex.Component
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.EF.Interfaces

Namespace Component
    Public Class ComponentAttributes
        Inherits AttributeBase(Of RndvCompAu, RndvComp)
        Implements IComponentAttributes

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Friend Function GetFull(aComponentId As Decimal?, aComponentVersion As Decimal?) As IQueryable(Of AttributeDTO) Implements IComponentAttributes.GetFull
            Return GetHeaders(aComponentId, aComponentVersion, True)
        End Function

        Friend Function GetHeaders(aComponentId As Decimal?, aComponentVersion As Decimal?, Optional aWithValueList As Boolean = False) As IQueryable(Of AttributeDTO) Implements IComponentAttributes.GetHeaders
            Dim lComponentIOs As RndvComp = Session.Context.RndvComp.FindFast(Session.Context, aComponentId, aComponentVersion)
            ' A missing component is a business error, while a link whose attribute cannot be
            ' resolved is treated as an inconsistency.
            If lComponentIOs Is Nothing Then Throw New Common.Exceptions.BusinessException(GetTranslatedException("ComponentNotFound"))
            Dim lResult As New List(Of AttributeDTO)
            For Each lCompAu As RndvCompAu In lComponentIOs.RndvCompAu
                Dim lAU As RndvAu = (New NavigableRndvCompAu(Session, lCompAu, True)).RndvAu
                If lAU Is Nothing Then Throw New InconsistencyException(GetTranslatedException("AttributeNotFound"))
                Dim lAttributeDTO As New AttributeDTO
                CustomMapper.Map(lAU, lAttributeDTO)

                ' These four assignments run after CustomMapper.Map, so the parent identity comes
                ' from the arguments and sequence and value come from the link row, not from the
                ' mapped attribute.
                lAttributeDTO.ParentId = aComponentId
                lAttributeDTO.ParentVersion = aComponentVersion
                lAttributeDTO.Sequence = lCompAu.AUSEQ
                lAttributeDTO.Value = lCompAu.VALUE
                ' The result is reassigned because the formatter returns a DTO.
                lAttributeDTO = FormatAttributeValueIfPossible(lAttributeDTO)
                lResult.Add(lAttributeDTO)
            Next
            ' Value lists are filled once for the whole list, after every DTO exists.
            If aWithValueList Then FillValueList(lResult)
            Return lResult.OrderBy(Function(x) x.Sequence).AsQueryable
        End Function

        ''' <summary>
        ''' The entity object is not read; only the audit description differs between the three
        ''' states.
        ''' </summary>
        Protected Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails With {.What = What.COMP_AU.GetDescription}
        End Function

        Protected Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails With {.What = What.COMP_AU_ADD.GetDescription}
        End Function

        Protected Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails With {.What = What.COMP_AU_DEL.GetDescription}
        End Function

        Protected Overrides Function GetSequenceNumber(aParentInstance As RndvComp) As Decimal
            ' Tracked rows, including added but unsaved ones, are combined with stored rows. Rows
            ' present in both do not change the maximum. Stored 1 and 2 plus a new local 3 gives
            ' 4; no rows gives 1.
            Dim lCompAUs As List(Of RndvCompAu) = Session.Context.RndvCompAu.Local.Where(Function(compAU) compAU.CP = aParentInstance.CP AndAlso compAU.VERSION = aParentInstance.VERSION).ToList
            lCompAUs.AddRange(Session.Context.RndvCompAu.Where(Function(compAU) compAU.CP = aParentInstance.CP AndAlso compAU.VERSION = aParentInstance.VERSION).ToList)
            If Not lCompAUs.Any Then Return 1
            Return lCompAUs.Select(Function(aX As RndvCompAu) aX.AUSEQ).Max + 1
        End Function

    End Class
End Namespace
