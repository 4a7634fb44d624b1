' Builds the attribute list of a protocol found by id and version. Each link row between the
' protocol and an attribute is resolved to its attribute through a navigable wrapper. The
' attribute is mapped into a DTO, and the DTO is then given the protocol's id and version together
' with the link row's sequence and value. The result is an in-memory list exposed as IQueryable.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Namespace Protocol
    Public Class ProtocolAttributes
        Inherits BusinessObject
        Implements IProtocolAttributes
        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Friend Function GetHeaders(ByVal aProtocolId As Decimal?, ByVal aProtocolVersion As Decimal?) As IQueryable(Of AttributeDTO) Implements IProtocolAttributes.GetHeaders
            Dim lProtocol As Global.RnD.Model.EF.RndvPt = Session.Context.RndvPt.FindFast(Session.Context, aProtocolId, aProtocolVersion)
            Dim LAttributesDTOList As New List(Of AttributeDTO)
            ' Each link row gives one DTO, so the result has as many entries as the protocol has
            ' link rows.
            For Each lProtAttrib As RndvPtAu In lProtocol.RndvPtAu
                Dim lAttrib As Global.RnD.Model.EF.RndvAu = New NavigableRndvPtAu(Session, lProtAttrib, True).RndvAu
                ' A link row whose attribute cannot be resolved ends the whole call with an
                ' InconsistencyException instead of being skipped.
                If lAttrib Is Nothing Then Throw New Exceptions.InconsistencyException(String.Format(GetTranslatedException("AttributeNotFound")))
                Dim lNewAttribute As New AttributeDTO
                CustomMapper.Map(lAttrib, lNewAttribute)
                ' These fields are written after CustomMapper.Map, so they replace whatever the
                ' mapper copied from the attribute.
                lNewAttribute.ParentId = aProtocolId
                lNewAttribute.ParentVersion = aProtocolVersion
                lNewAttribute.Sequence = lProtAttrib.AUSEQ
                lNewAttribute.Value = lProtAttrib.VALUE
                LAttributesDTOList.Add((lNewAttribute))
            Next
            ' AsQueryable wraps the finished list, so later query operators run in memory rather
            ' than against the database.
            Return LAttributesDTOList.AsQueryable

        End Function

    End Class
End Namespace
