' Handles frame attributes on top of AttributeBase for RndvFr frames and their RndvFrAu link rows,
' using the session's context. GetHeaders turns a frame's linked attributes into DTOs sorted by
' sequence. The three state overrides give the audit text for update, add and delete.
' GetSequenceNumber picks the next sequence number for a new link row of a frame.
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.Interfaces.Belmebex.Frame
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Frame
    Public Class FrameAttributes
        Inherits AttributeBase(Of RndvFrAu, RndvFr)
        Implements IFrameAttributes

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Friend Function GetHeaders(ByVal aFrameId As Decimal?, ByVal aFrameVersion As Decimal?, ByVal aFrameContext As Decimal) As IQueryable(Of AttributeDTO) Implements IFrameAttributes.GetHeaders
            ' The frame is looked up by id, version and context together; a missing frame raises a
            ' BusinessException before any attribute is read.
            Dim lEntity = Session.Context.RndvFr.FindFast(Session.Context, aFrameId, aFrameVersion, aFrameContext)
            If lEntity Is Nothing Then
                Throw New Common.Exceptions.BusinessException(GetTranslatedException("FrameTypeNotFound"))
            End If
            Dim lList As New List(Of AttributeDTO)
            For Each lAUEntity As RndvFrAu In lEntity.RndvFrAu
                ' A link row whose attribute cannot be resolved is treated as an inconsistency, so
                ' one broken row fails the whole call.
                Dim lAttribute As RndvAu = New NavigableRndvFrAu(Session, lAUEntity, True).RndvAu

                If lAttribute Is Nothing Then
                    Throw New InconsistencyException(GetTranslatedException("AttributeNotFound"))
                End If

                Dim lAUDto As New AttributeDTO()
                CustomMapper.Map(lAttribute, lAUDto)

                ' Parent id and version come from the arguments, while sequence and value come
                ' from the link row itself.
                lAUDto.ParentId = aFrameId
                lAUDto.ParentVersion = aFrameVersion
                lAUDto.Sequence = lAUEntity.AUSEQ
                lAUDto.Value = lAUEntity.VALUE

                lList.Add(lAUDto)
            Next
            ' The DTOs are built in memory, so the query runs over the list, not the database.
            Return lList.OrderBy(Function(x) x.Sequence).AsQueryable()
        End Function

        ''' <summary>
        ''' Each audit override ignores the entity and returns only a fixed description.
        ''' </summary>
        Protected Overrides Function GetUpdatedState(ByVal aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails() With {
                .What = What.FrameAttributeUpdated.GetDescription()
            }
        End Function

        Protected Overrides Function GetAddedState(ByVal aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails() With {
                .What = What.FrameAttributeAdded.GetDescription()
            }
        End Function

        Protected Overrides Function GetDeletedState(ByVal aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails() With {
                .What = What.FrameAttributeDeleted.GetDescription()
            }
        End Function

        Protected Overrides Function GetSequenceNumber(ByVal aParentInstance As RndvFr) As Decimal
            ' Entities already tracked in memory are counted so rows added but not yet saved also
            ' raise the next number.
            Dim lAddedAttributes As List(Of RndvFrAu) = Session.Context.RndvFrAu.Local.Where(Function(aX) aX.FR = aParentInstance.FR AndAlso aX.FR_VERSION = aParentInstance.FR_VERSION).ToList()
            lAddedAttributes.AddRange(Session.Context.RndvFrAu.Where(Function(aX) aX.FR = aParentInstance.FR AndAlso aX.FR_VERSION = aParentInstance.FR_VERSION).ToList())
            If Not lAddedAttributes.Any() Then
                Return 1
            End If
            ' With no rows the result is 1; with sequences 1, 2 and 5 it is 6, and a row in both
            ' sources does not change the maximum.
            Return lAddedAttributes.Select(Function(aX) aX.AUSEQ).Max() + 1
        End Function
    End Class
End Namespace
