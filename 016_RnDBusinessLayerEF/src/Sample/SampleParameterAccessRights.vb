' Reads and saves the access rights of a sample parameter record, and leaves the actual work to
' the AccessRights base class. GetHeaders finds the RndvScPa entity by sample, parameter group,
' group node, parameter and parameter node, then passes it to GetAll. Update checks that a parent
' entity is given and passes the new and old DTO lists to SetAccessRights.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.BusinessLayer.Interfaces.UserManagement
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Sample
Public Class SampleParameterAccessRights
    Inherits AccessRights
    Implements ISampleParameterAccessRights

    ''' <summary>
    ''' The constructor is Friend, so only code in this assembly can create the class; the session
    ''' supplies the context and current user that the methods below use.
    ''' </summary>
    Friend Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    Friend Function GetHeaders(aSampleId As Decimal, aParameterGroup As Decimal, aParameterGroupNode As Decimal, aParameter As Decimal, aParameterNode As Decimal) As List(Of AccessRightDTO) Implements ISampleParameterAccessRights.GetHeaders
        Dim lRndvScPa = Session.Context.RndvScPa.FindFast(Session.Context, aSampleId, aParameterGroup, aParameterGroupNode, aParameter, aParameterNode)
        Return GetAll(lRndvScPa)
    End Function

    Public Overloads Sub Update(aNewAccessRightDtos As List(Of AccessRightDTO), aOldAccessRightDtos As List(Of AccessRightDTO), aParentEntity As RndvScPa) Implements ISampleParameterAccessRights.Update
        Session.Context.RndvUpUs.FirstOrDefault(Function(i) i.US = Session.User.UserId)

        ' Test whether the parent entity is assigned. If not then throw.
        If aParentEntity Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("ParameterAccessRights"), aParentEntity?.DESCRIPTION))
        End If

        ' A missing old list becomes an empty one, so SetAccessRights never receives Nothing for
        ' the previous rights.
        SetAccessRights(aNewAccessRightDtos, If(aOldAccessRightDtos, New List(Of AccessRightDTO)), aParentEntity)
    End Sub

    Public Function CopyAccessRights(aSourceSampleId As String, aDestinationSampleId As String) As List(Of AccessRightDTO)
        Return New List(Of AccessRightDTO)
    End Function
End Class
End Namespace
