' Handles info-card status changes and lists the attributes attached to an info field inside an
' info card's profile. ChangeStatus turns the model object into its EF entity through GetEntity
' and passes it, with an optional comment, to the status modifier as a one-element list. GetEntity
' picks the entity view from the object's interface, and for info cards and info fields also from
' the type of the parent instance. The attribute lookup first finds the profile-field header row
' in the context, then asks the attribute service for headers keyed on that row.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.RequestContext
Imports RnD.Common.TypeUtil
Imports RnD.Model
Imports RnD.BusinessLayer.EF.Factory
Imports System.Reflection
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Communication
Imports LorriVio.Logger
Imports RnD.Common.DateUtil
Imports RnD.Customizations.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.BaseTypes
Imports RnD.Model.EF.ExtensionMethods

Namespace API.Procedures
    ''' <summary>
    ''' Class for procedures and internal things used by procedures
    ''' </summary>
    Friend Class InfoCardProcedures
        Inherits Procedure
        Implements IInfoCardProcedures

        Sub New(ByVal aBusinessFactorySession As BusinessObjectFactory)
            MyBase.New(aBusinessFactorySession)
        End Sub

        Public Sub ChangeStatus(aInfoCard As IInfoCard, aStatusId As Decimal, Optional aComment As String = Nothing) Implements IInfoCardProcedures.ChangeStatus
            ' GetEntity returns Nothing when no branch matches, and that Nothing is placed in the
            ' list unchanged. The assignment also needs the entity to implement
            ' IStatusChangingEntity, or it throws.
            Dim lEntity As IStatusChangingEntity = Me.GetEntity(aInfoCard)
            BusinessObjectFactory.StatusModifier.ModifyStatusWithAllTransitions(aStatusId, New List(Of IStatusChangingEntity) From {lEntity}, aComment)
        End Sub

        Public Function GetInfoProfileInfoFieldAttributes(aInfoField As IInfoField, aInfoCard As IInfoCard) As List(Of Model.IAttribute) Implements IInfoCardProcedures.GetInfoProfileInfoFieldAttributes
            ' The first Where runs in the database on profile id, profile version, field id and
            ' identifier. ToList loads those rows, and then the version filter runs in memory and
            ' keeps rows whose IE_VERSION is the field's version or -1. For example, field version
            ' 3 matches rows with IE_VERSION 3 or -1, and the first one in list order wins.
            Dim lHeader As RnD.Model.EF.RndvIpIe = BusinessObjectFactory.GenericFactorySession.Context.RndvIpIe.Where(Function(x) x.IP = aInfoCard.ID.Value AndAlso x.VERSION = aInfoCard.InfoProfileVersion.Value AndAlso x.IE = aInfoField.ID.Value AndAlso x.IDENTIFIER = aInfoField.Identifier).ToList.Where(Function(x) x.IE_VERSION.Value = aInfoField.InfoFieldVersion.Value OrElse x.IE_VERSION.Value = -1).FirstOrDefault
            ' If no row matched, an empty list is returned. Otherwise it builds one
            ' attribute per header row returned.
            If lHeader Is Nothing Then Return New List(Of Model.IAttribute)
            ' Headers are requested with the matched row's own IE_VERSION, which can be -1 rather
            ' than the field's version. Each header is wrapped as an attribute with Nothing as the
            ' third argument.
            Return (From au In BusinessObjectFactory.InfoProfileInfoFieldAttributes.GetHeaders(lHeader.IP, lHeader.VERSION, lHeader.IE, lHeader.IE_VERSION, lHeader.SEQ) Select New Attribute(Of RnD.Model.EF.RndvAu)(au, API, Nothing)).Cast(Of Model.IAttribute).ToList
        End Function

        ''' <summary>
        ''' The type checks are separate Ifs rather than ElseIf, so an object that implements
        ''' several of these interfaces gets the last matching lookup. The order is document, info
        ''' card, info field, method, parameter, parameter group, request, sample. Nothing comes
        ''' back when no branch matches.
        ''' </summary>
        Private Function GetEntity(aObject As ICustomizationObject) As IEntity
            Dim lType = aObject.GetType
            Dim lSession As RnD.Model.EF.RnDConnection = BusinessObjectFactory.GenericFactorySession.Context
            Dim lEntity As IEntity = Nothing

            If GetType(IDocument).IsAssignableFrom(lType) Then
                Dim iObject As IDocument = DirectCast(aObject, IDocument)
                lEntity = lSession.RndvDc.FindFast(lSession, iObject.ID)
            End If

            ' The parent instance's type selects the view. Only the specification key includes
            ' ParentVersion, and a parent of any other type leaves lEntity unchanged.
            If GetType(IInfoCard).IsAssignableFrom(lType) Then
                Dim iObject As IInfoCard = DirectCast(aObject, IInfoCard)
                If TypeOf iObject.ParentInstance Is IRequest Then
                    lEntity = lSession.RndvRqIc.FindFast(lSession, iObject.ParentId, iObject.ID, iObject.NodeNumber)
                End If
                If TypeOf iObject.ParentInstance Is IWorksheet Then
                    lEntity = lSession.RndvWsIc.FindFast(lSession, iObject.ParentId, iObject.ID, iObject.NodeNumber)
                End If
                If TypeOf iObject.ParentInstance Is IPlate Then
                    lEntity = lSession.RndvPlIc.FindFast(lSession, iObject.ParentId, iObject.ID, iObject.NodeNumber)
                End If
                If TypeOf iObject.ParentInstance Is ISample Then
                    lEntity = lSession.RndvScIc.FindFast(lSession, iObject.ParentId, iObject.ID, iObject.NodeNumber)
                End If
                If TypeOf iObject.ParentInstance Is ISpecification Then
                    lEntity = lSession.RndvSpIc.FindFast(lSession, iObject.ParentId, iObject.ParentVersion, iObject.ID, iObject.NodeNumber)
                End If
            End If

            ' Info fields are keyed by root id, card, card node, field id and field node. There is
            ' no specification branch, so a specification parent yields no entity here.
            If GetType(IInfoField).IsAssignableFrom(lType) Then
                Dim iObject As IInfoField = DirectCast(aObject, IInfoField)
                If TypeOf iObject.ParentInstance Is IRequest Then
                    lEntity = lSession.RndvRqIi.FindFast(lSession, iObject.RootId, iObject.InfoCard, iObject.InfoCardNodeNumber, iObject.ID, iObject.InfoFieldNodeNumber)
                End If
                If TypeOf iObject.ParentInstance Is IWorksheet Then
                    lEntity = lSession.RndvWsIi.FindFast(lSession, iObject.RootId, iObject.InfoCard, iObject.InfoCardNodeNumber, iObject.ID, iObject.InfoFieldNodeNumber)
                End If
                If TypeOf iObject.ParentInstance Is IPlate Then
                    lEntity = lSession.RndvPlIi.FindFast(lSession, iObject.RootId, iObject.InfoCard, iObject.InfoCardNodeNumber, iObject.ID, iObject.InfoFieldNodeNumber)
                End If
                If TypeOf iObject.ParentInstance Is ISample Then
                    lEntity = lSession.RndvScIi.FindFast(lSession, iObject.RootId, iObject.InfoCard, iObject.InfoCardNodeNumber, iObject.ID, iObject.InfoFieldNodeNumber)
                End If
            End If

            ' A method is found by its full sample, parameter group, parameter and method path,
            ' with a node number at each level. The parameter and parameter-group lookups below
            ' use shorter prefixes of that same path.
            If GetType(IMethod).IsAssignableFrom(lType) Then
                Dim iObject As IMethod = DirectCast(aObject, IMethod)
                lEntity = lSession.RndvScMe.FindFast(lSession, iObject.Sample, iObject.ParameterGroup, iObject.ParameterGroupNode,
                                                      iObject.Parameter, iObject.ParameterNode, iObject.Method, iObject.MethodNode)
            End If

            If GetType(IParameter).IsAssignableFrom(lType) Then
                Dim iObject As IParameter = DirectCast(aObject, IParameter)
                lEntity = lSession.RndvScPa.FindFast(lSession, iObject.Sample, iObject.ParameterGroup, iObject.ParameterGroupNode,
                                                      iObject.Parameter, iObject.ParameterNode)
            End If

            If GetType(IParameterGroup).IsAssignableFrom(lType) Then
                Dim iObject As IParameterGroup = DirectCast(aObject, IParameterGroup)
                lEntity = lSession.RndvScPg.FindFast(lSession, iObject.Sample, iObject.ParameterGroup, iObject.ParameterGroupNode)
            End If

            ' Requests and samples are checked last, so a match here replaces any entity found by
            ' an earlier branch.
            If GetType(IRequest).IsAssignableFrom(lType) Then
                Dim iObject As IRequest = DirectCast(aObject, IRequest)
                lEntity = lSession.RndvRq.FindFast(lSession, iObject.ID)
            End If

            If GetType(ISample).IsAssignableFrom(lType) Then
                Dim iObject As ISample = DirectCast(aObject, ISample)
                lEntity = lSession.RndvSc.FindFast(lSession, iObject.ID)
            End If

            Return lEntity
        End Function

    End Class
End Namespace
