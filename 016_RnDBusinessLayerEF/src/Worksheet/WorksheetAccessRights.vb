' Reads and updates the access rights of one worksheet through the session's Entity Framework
' context. GetHeaders loads the worksheet's rows from the access-right view and maps them to DTOs
' with the inherited MapEntitites. UpdateAccessRights checks the new and old DTO lists with the
' inherited CheckAndSetNestedProperty, then Update loads the worksheet entity and passes both
' lists to the inherited SetAccessRights.
#Region "Imports"

Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.Data.Entity
Imports PostSharp
Imports RnD.BusinessLayer.Interfaces.Worksheet

#End Region ' Imports

Namespace Worksheet

    Public Class WorksheetAccessRights
        Inherits AccessRight.AccessRights
        Implements IWorksheetAccessRights

#Region "Constructor"

        ''' <summary>
        ''' Friend, so only code in this assembly can create it; the session is handed to the base
        ''' class.
        ''' </summary>
        Friend Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region ' Constructor

#Region "Methods"

        ''' <summary>
        ''' Return a list of AccessRights
        ''' </summary>
        ''' <param name="aWorksheetId">The Worksheet id</param>
        ''' <remarks>Yes this could be moved inside WorksheetReferenceVersion</remarks>
        Public Function GetHeaders(ByVal aWorksheetId As Decimal?) As List(Of AccessRightDTO) Implements IWorksheetAccessRights.GetHeaders

            ' ToList runs the query at once, so MapEntitites works on loaded rows rather than on a
            ' live query.
            Dim lAccessRightsEntities As List(Of RndvWsAc) = (From lAr In Me.Session.Context.RndvWsAc
                                                                Where lAr.WS = aWorksheetId).ToList

            Return MapEntitites(lAccessRightsEntities)

        End Function

        Friend Sub UpdateAccessRights(ByVal aNewWorksheet As WorksheetFullDTO, ByVal aOldWorksheet As WorksheetFullDTO) Implements IWorksheetAccessRights.UpdateAccessRights
            If CheckAndSetNestedProperty(aNewWorksheet.AccessRights, aOldWorksheet.AccessRights) Then
                ' Update is skipped only when both lists are Nothing; if just one is Nothing,
                ' Update still runs and receives it.
                If Not (aNewWorksheet.AccessRights Is Nothing AndAlso aOldWorksheet.AccessRights Is Nothing) Then
                    Update(aNewWorksheet.AccessRights, aOldWorksheet.AccessRights, aNewWorksheet.ID)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Update AccessRights
        ''' </summary>
        ''' <param name="aNewAccessRightDtos">New AccessRights</param>
        ''' <param name="aOldAccessRightDtos">Old AccessRights</param>
        ''' <param name="aWorksheetId">The worksheet id</param>
        Private Sub Update(ByVal aNewAccessRightDtos As List(Of AccessRightDTO),
                                                    ByVal aOldAccessRightDtos As List(Of AccessRightDTO),
                                                    ByVal aWorksheetId As Decimal?)

            'The Worksheet itself
            Dim lWs As RndvWs = Me.Session.Context.RndvWs.FindFast(Me.Session.Context, aWorksheetId)

            ' A missing worksheet throws a translated business error before any access right is
            ' changed.
            If lWs Is Nothing Then
                Throw New BusinessException(GetTranslatedException("WorkSheetAccessRights"))
            End If

            SetAccessRights(aNewAccessRightDtos, aOldAccessRightDtos, lWs)
        End Sub

#End Region ' Methods

    End Class

End Namespace
