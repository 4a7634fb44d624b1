' Reads and changes the access rights of one plate through the shared AccessRights base class and
' the session's entity context. GetHeaders loads the RndvPlAc rows for a plate id and maps them to
' DTOs. UpdateAccessRights compares the new and old plate DTOs and, when a change is reported,
' hands both lists to Update, which finds the plate entity before calling the base
' SetAccessRights.
Option Strict On
Option Explicit On

Imports RnD.BusinessLayer.Interfaces.Plate
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.Model.EF
Imports RnD.Common.Enums

Namespace Plate

    Public Class PlateAccessRights
        Inherits AccessRights
        Implements IPlateAccessRights

#Region "Constructor"

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Creates new instance of PlateAccessRights class.
        ''' </summary>
        ''' <param name="aSession">Current session.</param>
        ''' --------------------------------------------------------------------------------
        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region

        ''' --------------------------------------------------------------------------------
        ''' <inheritdoc />
        ''' --------------------------------------------------------------------------------
        Public Function GetHeaders(ByVal aPlateId? As Decimal) As List(Of AccessRightDTO) Implements IPlateAccessRights.GetHeaders
            ' ToList runs the query at once, so the mapping works on rows already loaded in
            ' memory.
            Dim helper As List(Of RndvPlAc) = (From lAr In Session.Context.RndvPlAc Where lAr.PL = aPlateId).ToList
            GetHeaders = MapEntitites(helper)
        End Function

        Friend Sub UpdateAccessRights(aNewPlate As PlateFullDTO, aOldPlate As PlateFullDTO) Implements IPlateAccessRights.UpdateAccessRights
            ' Update runs only when CheckAndSetNestedProperty returns True and at least one of the
            ' two lists is not Nothing; two Nothing lists are skipped.
            If (CheckAndSetNestedProperty(aNewPlate.AccessRights, aOldPlate.AccessRights) AndAlso Not (aNewPlate.AccessRights Is Nothing = True AndAlso aOldPlate.AccessRights Is Nothing = True)) Then
                Update(aNewPlate.AccessRights, aOldPlate.AccessRights, aNewPlate.ID)
            End If
        End Sub

        Private Sub Update(aNewAccessRightDtos As List(Of AccessRightDTO), aOldAccessRightDtos As List(Of AccessRightDTO), aPlateId? As Decimal)
            Dim plate As RndvPl = Session.Context.RndvPl.FindFast(Session.Context, aPlateId)
            ' A missing plate stops the update with a translated BusinessException, so
            ' SetAccessRights never receives Nothing.
            If (plate Is Nothing) Then
                Throw New Global.RnD.Common.Exceptions.BusinessException(GetTranslatedException("PlateAccessRights"))
            End If
            SetAccessRights(aNewAccessRightDtos, aOldAccessRightDtos, plate)

        End Sub

    End Class

End Namespace
