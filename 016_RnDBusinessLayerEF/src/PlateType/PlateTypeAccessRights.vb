' Reads and updates the access rights of a plate type identified by id and version, using the
' session given to the constructor. GetHeaders filters the access-right rows and maps them through
' the inherited MapEntitites. Update first loads the plate type, then hands the new and old lists
' to the inherited SetAccessRights.
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions

Namespace PlateType
    Public Class PlateTypeAccessRights : Inherits AccessRights : Implements IPlateTypeAccessRights

        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Friend Function GetHeaders(aId As Decimal?, aVersion As Decimal?) As List(Of AccessRightDTO) Implements IPlateTypeAccessRights.GetHeaders

            Dim lHeaders As List(Of RndvPltAc) 'fetch the access rights headers

            ' Only rows whose UP is above -1 are returned, so an UP of -1 or lower excludes a row
            ' from the headers.
            lHeaders = (From lAr In Session.Context.RndvPltAc
                            Where lAr.PT = aId AndAlso lAr.VERSION = aVersion AndAlso lAr.UP > -1).ToList

            Return MapEntitites(lHeaders)

        End Function

        Friend Sub Update(aNewAccessRights As List(Of AccessRightDTO),
                          aOldAccessRights As List(Of AccessRightDTO),
                          aWtId As Decimal?, aWtVersion As Decimal?) _
                              Implements IPlateTypeAccessRights.Update

            Dim lWt As RndvPlt

            lWt = Session.Context.RndvPlt.FindFast(Session.Context, aWtId, aWtVersion)

            ' Stopping here means SetAccessRights is never called with Nothing as the plate type.
            If lWt Is Nothing Then
                Throw New BusinessException _
                    (GetTranslatedException("PlateTypeAccessRights"))
            End If

            SetAccessRights(aNewAccessRights, aOldAccessRights, lWt)

        End Sub

    End Class
End Namespace
