' Reads and replaces the access rights of one sample type, keyed by id and version, through the
' session's EF context. GetHeaders filters the sample-type access-right view and maps the rows
' with the inherited MapEntitites. Update first loads the sample type record, then passes it with
' the new and old rights to the inherited SetAccessRights.
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.BusinessLayer.Interfaces.Model
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.SampleType
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF.ExtensionMethods

Namespace SampleType

    Public Class SampleTypeAccessRights
        Inherits AccessRights
        Implements RnD.BusinessLayer.Interfaces.ISampleTypeAccessRights

        Friend Sub New(ByVal aSession As ISession(Of RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

        Friend Function GetHeaders(ByVal aId As Decimal?, ByVal aVersion As System.Decimal?) As List(Of AccessRightDTO) Implements RnD.BusinessLayer.Interfaces.ISampleTypeAccessRights.GetHeaders
            ' Only rows for this exact id and version are read, and rows whose UP is -1 or lower
            ' are left out.
            Dim lAccRights = (From lAr In Session.Context.RndvStAc
                              Where lAr.ST = aId AndAlso lAr.VERSION = aVersion AndAlso lAr.UP > -1
                              Select lAr).ToList()

            Return MapEntitites(lAccRights)
        End Function

        Friend Sub Update(aNewAccessRights As List(Of AccessRightDTO), aOldAccessRights As List(Of AccessRightDTO), ByVal aId As Decimal?, ByVal aVersion As System.Decimal?) Implements RnD.BusinessLayer.Interfaces.ISampleTypeAccessRights.Update
            ' Key values go in the order id, then version.
            Dim lSampleType As SampleTypeRecord = Session.Context.RndvSt.FindFast(Session.Context, New Object() {aId, aVersion})

            ' Throws before any access right is changed, so an unknown id or version leaves the
            ' data untouched.
            If lSampleType Is Nothing Then
                Throw New BusinessException(GetTranslatedException("SampleTypeAccessRights"))

            End If

            SetAccessRights(aNewAccessRights, aOldAccessRights, lSampleType)

        End Sub


    End Class

End Namespace
