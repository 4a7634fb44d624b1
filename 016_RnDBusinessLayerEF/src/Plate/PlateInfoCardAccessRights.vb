' Reads and writes access-right records that belong to a plate info card. Update checks the parent
' entity and passes the new and old DTO lists to the inherited SetAccessRights. GetHeaders loads
' the matching RndvPlIcAc rows through the shared Session and converts them with the inherited
' MapEntitites.
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Plate
Imports RnD.Common.Enums
Imports RnD.Common.Extensions
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.RnDConnection

Namespace Plate
    Public Class PlateInfoCardAccessRights
        Inherits AccessRights
        Implements IPlateInfoCardAccessRights

        ''' <summary>
        ''' Friend scope means only code in this assembly can create the object, and it must supply
        ''' the session that both methods use.
        ''' </summary>
        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        <Log>
        Public Sub Update(ByVal aNewAccessRightDtos As List(Of AccessRightDTO), ByVal aOldAccessRightDtos As List(Of AccessRightDTO), ByVal aParentEntity As RndvPlIc) Implements IPlateInfoCardAccessRights.Update
            If (aParentEntity Is Nothing) Then
                Throw New BusinessException(String.Format(GetTranslatedException("InfoCardAccessRights"), aParentEntity?.DESCRIPTION))
            End If
            ' A missing old list becomes an empty one, so SetAccessRights always receives two
            ' lists, for example when a card has no earlier rights.
            SetAccessRights(aNewAccessRightDtos, If(aOldAccessRightDtos, New List(Of AccessRightDTO)), aParentEntity)
        End Sub

        <Log>
        Public Function GetHeaders(ByVal aPlateId As Decimal?, ByVal aInfoCardId As Decimal?, ByVal aInfoCardNodeNumber As Decimal?) As IEnumerable(Of AccessRightDTO) Implements IPlateInfoCardAccessRights.GetHeaders
            ' A row is kept only when its plate, info card and node number all match.
            Dim lEntitites As List(Of RndvPlIcAc) = (From lAr In Session.Context.RndvPlIcAc.Where(Function(lAr) lAr.PL = aPlateId AndAlso lAr.IC = aInfoCardId AndAlso lAr.ICNODE = aInfoCardNodeNumber)).ToList()
            Return MapEntitites(lEntitites)
        End Function
    End Class
End Namespace
