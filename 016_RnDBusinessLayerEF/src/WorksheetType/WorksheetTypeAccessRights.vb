' Reads and updates the access rights of one worksheet type, which is always identified by its id
' together with its version. Reads query the RndvWtAc view directly and map the rows with the
' inherited MapEntitites. Updates first load the parent RndvWt for the same id and version, then
' pass it to the inherited SetAccessRights.
Imports PostSharp.Patterns.Diagnostics

Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace WorksheetType

    Public Class WorksheetTypeAccessRights
        Inherits AccessRight.AccessRights
        Implements IWorksheetTypeAccessRights

        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Gets headers.
        ''' </summary>
        ''' <param name="aId">The a worksheet type id.</param>
        ''' <param name="aVersion">The a worksheet type version.</param>
        ''' <returns>List(Of AccessRightDTO).</returns>
        <Log()>
        Friend Function GetHeaders(aId As Decimal?, aVersion As Decimal?) As List(Of AccessRightDTO) Implements IWorksheetTypeAccessRights.GetHeaders
            Dim lAccessRights As List(Of RndvWtAc)

            ' Only rows whose UP is zero or greater are kept, so entries with a negative UP never
            ' reach the mapped result.
            lAccessRights = (From lAr In Session.Context.RndvWtAc
                             Where lAr.WT = aId _
                    AndAlso lAr.VERSION = aVersion _
                    AndAlso lAr.UP > -1).Select(Function(lAr) lAr).ToList()

            Return MapEntitites(lAccessRights)
        End Function

        <Log()>
        Friend Overloads Sub Update(aNewAccessRights As List(Of AccessRightDTO), aOldAccessRights As List(Of AccessRightDTO), aWtId As Decimal?, aWtVersion As Decimal?)
            Dim lRndvWt As RndvWt

            lRndvWt = Session.Context.RndvWt.FindFast(Session.Context, aWtId, aWtVersion)

            ' The parent worksheet type must exist before any rights are changed. If it is
            ' missing, the method throws a translated BusinessException before SetAccessRights
            ' runs.
            If lRndvWt Is Nothing Then Throw New BusinessException(GetTranslatedException("WorksheetTypeAccessRights"))

            SetAccessRights(aNewAccessRights, aOldAccessRights, lRndvWt)
        End Sub

    End Class
End Namespace
