Imports PostSharp.Patterns.Model
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.EventTemplate
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Exceptions
Imports RnD.Common.Enums
Imports RnD.Model.EF.ExtensionMethods
Imports System.Diagnostics.CodeAnalysis
Imports RnD.Common

Namespace EventTemplate

    ''' <summary>
    ''' Class which manages EventTemplate access rights to user group
    ''' </summary>
    Public Class EventTemplateAccessRights
        Inherits AccessRight.AccessRights

        Implements IEventTemplateAccessRights

#Region "Constructor(s)"

        ''' <summary>
        ''' Overloaded constructor
        ''' takes ISession implementation instance
        ''' </summary>
        <IntentionallyExposedAttribute>
        Friend Sub New(ByVal aSession As ISession(Of Global.RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region

#Region "Public Methods"

#Region "GetHeaders"

        ''' <summary>
        ''' This is a function overload which is called by web api/odata to get access rights of an eventtemplate as they are stored in database(RndVetAc)
        ''' </summary>
        ''' <param name="aId"></param>
        ''' <param name="aVersion"></param>
        Friend Overloads Function GetHeaders(ByVal aId As Decimal?, ByVal aVersion As Decimal?) As List(Of AccessRightDTO)
            ' Rows whose UP is -1 or lower are left out, so only entries with UP of 0 or above are
            ' returned. ToList runs the query before the rows are mapped.
            Dim lAccessRights = (From lAr In Session.Context.RndvEtAc Where lAr.ET = aId AndAlso lAr.VERSION = aVersion AndAlso lAr.UP > -1 Select lAr).ToList()
            Return MapEntitites(lAccessRights)
        End Function

        ''' <summary>
        ''' Get access rights assigned to user group
        ''' </summary>
        ''' <remarks>If mapper defined else underlying entity is returned</remarks>
        Private Function IEventTemplateAccessRights_GetHeaders(ByVal aId As Decimal?, ByVal aVersion As Decimal?) As List(Of AccessRightDTO) Implements IEventTemplateAccessRights.GetHeaders
            ' The interface member passes through to the Friend overload, so interface callers and
            ' web api callers get the same list.
            Return GetHeaders(aId, aVersion)
        End Function

#End Region

#Region "update"

        ''' <summary>
        ''' Function overload which is called by web api/odata to update access rights of an event template
        ''' </summary>
        ''' <param name="aNewAccessRights"></param>
        ''' <param name="aOldAccessRights"></param>
        ''' <param name="aId"></param>
        ''' <param name="aVersion"></param>
        Friend Overloads Sub Update(ByVal aNewAccessRights As List(Of AccessRightDTO), ByVal aOldAccessRights As List(Of AccessRightDTO), ByVal aId As Decimal?, ByVal aVersion As Decimal?)

            ' The template is loaded first. An unknown id and version pair throws before any
            ' access right changes.
            Dim lRNDvEt = Session.Context.RndvEt.FindFast(Session.Context, aId, aVersion)
            If lRNDvEt Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("EventTemplateAccessRights")))
            End If

            ' Both the new and the old lists go to the base class, together with the loaded
            ' template entity.
            SetAccessRights(aNewAccessRights, aOldAccessRights, lRNDvEt)

        End Sub

#End Region


#End Region

    End Class

End Namespace
