' Manages access rights attached to one parameter group entity of a sample, relying on the
' inherited AccessRights base class for storing and reading them. Update requires a parent entity
' and passes both new and old right lists to SetAccessRights. GetHeaders finds the entity through
' the session context and returns the base class's rights for it.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Sample
	Public Class SampleParameterGroupAccessRights
		Inherits RnD.BusinessLayer.EF.AccessRight.AccessRights
		Implements ISampleParameterGroupAccessRights

		Friend Sub New(aSession As ISession(Of RnDConnection))
			MyBase.New(aSession)
		End Sub


		Public Sub Update(aNewAccessRightDtos As List(Of AccessRightDTO), aOldAccessRightDtos As List(Of AccessRightDTO), aParentEntity As RndvScPg) Implements ISampleParameterGroupAccessRights.Update
			If aParentEntity Is Nothing Then
				Throw New BusinessException(String.Format(GetTranslatedException("ParameterGroupAccessRights"), aParentEntity?.DESCRIPTION))
			End If
			' A missing old list becomes an empty one, so SetAccessRights always receives a list
			' even on a first save.
			SetAccessRights(aNewAccessRightDtos, If(aOldAccessRightDtos, New List(Of AccessRightDTO)), aParentEntity)
		End Sub

		Public Function GetHeaders(aSampleId As Decimal, aParameterGroup As Decimal, aParameterGroupNode As Decimal) As IEnumerable(Of AccessRightDTO) Implements ISampleParameterGroupAccessRights.GetHeaders
			' Sample, group and node together identify the parameter group row; the result goes
			' straight to GetAll.
			Dim lSample = Session.Context.RndvScPg.FindFast(Session.Context, aSampleId, aParameterGroup, aParameterGroupNode)

			Return GetAll(lSample)
		End Function

		Public Function CopyAccessRights(aSourceSampleId As String, aDestinationSampleId As String) As List(Of AccessRightDTO) Implements ISampleParameterGroupAccessRights.CopyAccessRights
			Dim lList As New List(Of AccessRightDTO)
			Return lList
		End Function
	End Class
End Namespace
