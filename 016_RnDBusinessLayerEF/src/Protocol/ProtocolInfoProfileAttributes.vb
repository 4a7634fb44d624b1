' Fetches the attribute headers linked to one version of a protocol and one version of an info
' profile, as a list of DTOs ordered by AUSEQ. It queries the RndvPtIpAu set of the session's
' context and maps each row with a compiled mapper.
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Common

Namespace Protocol

    Public Class ProtocolInfoProfileAttributes
        Inherits Base.BusinessObject
        Implements IProtocolInfoProfileAttributes

#Region " CONSTRUCTION "

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region

#Region " INTERFACE METHODS "

        Friend Function GetHeaders(ByVal aProtocolId? As Decimal, ByVal aProtocolVersion? As Decimal, _
                                    ByVal aInfoProfileId? As Decimal, ByVal aInfoProfileVersion? As Decimal) As IQueryable(Of AttributeDTO) Implements IProtocolInfoProfileAttributes.GetHeaders

            ' A row must match all four keys: protocol, protocol version, info profile and info
            ' profile version.
            Dim lUvPtIpAuQuery = From lUvptipau In Session.Context.RndvPtIpAu Where lUvptipau.PT = aProtocolId AndAlso lUvptipau.VERSION = aProtocolVersion AndAlso lUvptipau.IP = aInfoProfileId AndAlso lUvptipau.IP_VERSION = aInfoProfileVersion Order By lUvptipau.AUSEQ
            ' ToList runs the query right away. AsQueryable then wraps the list held in memory, so
            ' any further operators a caller adds work on that list and are not sent to the
            ' database.
            Return lUvPtIpAuQuery.Select(CustomMapper.RndvPtIpAu_DtoCompiled).ToList.AsQueryable


        End Function

#End Region

    End Class

End Namespace
