' Reads and updates the access rights of a protocol identified by an id and version pair, using
' the session supplied at construction. GetHeaders filters the protocol access-right view and maps
' the matching rows to DTOs through the inherited mapper. Update first looks up the protocol, then
' hands the new and old right lists to the inherited SetAccessRights.
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF

Namespace Protocol
    Public Class ProtocolAccessRights
        Inherits AccessRights
        Implements IProtocolAccessRights
        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Friend Function GetHeaders(ByVal aId As Decimal?, ByVal aVersion As Decimal?) As List(Of AccessRightDTO) Implements IProtocolAccessRights.GetHeaders
            ' Rows are kept only when they match both id and version and UP is above -1, so any
            ' row with UP of -1 or lower is left out.
            Dim lUtilAccessRights = Session.Context.RndvPtAc.Where(Function(lAr) (lAr.PT = aId) AndAlso (lAr.VERSION = aVersion) AndAlso lAr.UP > -1)
            Dim LEntityList As List(Of RndvPtAc) = lUtilAccessRights.Select(Function(lAr) lAr).ToList()
            Return MapEntitites(LEntityList)
        End Function

        Friend Sub Update(aNewAccessRights As List(Of AccessRightDTO), aOldAccessRights As List(Of AccessRightDTO), aPtId As Decimal?, aPtVersion As Decimal?) Implements IProtocolAccessRights.Update
            ' Update stops with a BusinessException when no protocol matches the id and version,
            ' so SetAccessRights only ever receives an existing protocol entity.
            Dim lProtocol As RndvPt = Session.Context.RndvPt.FindFast(Session.Context, aPtId, aPtVersion)
            If lProtocol Is Nothing Then Throw New BusinessException(String.Format(GetTranslatedException("RequestTemplateAccessRights")))
            SetAccessRights(aNewAccessRights, aOldAccessRights, lProtocol)
        End Sub

    End Class


End Namespace
