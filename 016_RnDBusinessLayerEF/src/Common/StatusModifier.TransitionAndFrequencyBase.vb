' Part of StatusModifier that chooses the audit code for a lifecycle status change, lazily creates
' the entity approver factory, and copies assignment-frequency bookkeeping from a historic
' configuration version onto the active one. Each frequency handler passes its pairs of link
' collections, one active and one historic, to the shared HandleLinks routine. That routine
' matches links by their frequency definition, fills in only the fields still at default values,
' and stamps the audit code on the link. Small helpers turn a serialized lifecycle DTO into its
' entity and check a transition's functional access for the session's active user.
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common
Imports RnD.Common.AssignmentFrequency
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF

Namespace Common
    Partial Public Class StatusModifier
        Inherits BusinessObject
        Implements IStatusModifier

        ''' <summary>
        ''' A manual transition maps to LSCRMT. Otherwise the entity's approval decides: an APPROVED
        ''' value of True gives LSCRAP and anything else gives LSCRDF.
        ''' </summary>
        Private Function GetStatusChangeWhat(aIsManualTransition As NullableBool, aRndvSs As RndvSs) As What

            Select Case aIsManualTransition
                Case NullableBool.True
                    Return What.LSCRMT

                Case NullableBool.False
                    Return If(aRndvSs.APPROVED = NullableBool.True, What.LSCRAP, What.LSCRDF)
            End Select
        End Function


        ''' <summary>
        ''' Backing store for the lazily created factory. It stays Nothing until the property below
        ''' is first read.
        ''' </summary>
        Private Property _mEntityApproverFactory As EntityApproverFactory

        Private ReadOnly Property EntityApproverFactory As EntityApproverFactory

            Get
                ' The lambda runs only while the field is Nothing, so one factory is built from
                ' the current Session and reused for every later read.
                Return If(_mEntityApproverFactory, (Function()
                                                       _mEntityApproverFactory = New EntityApproverFactory(Session)
                                                       Return _mEntityApproverFactory
                                                   End Function)())
            End Get

        End Property

        ''' <summary>
        ''' Carries a lifecycle transition row together with its functional access rights, either of
        ''' which may be absent.
        ''' </summary>
        Friend Class Transition
            ''' <summary>
            ''' Might be Nothing
            ''' </summary>
            Public Property RndvLcTr As RndvLcTr
            ''' <summary>
            ''' Might be Nothing
            ''' </summary>
            Public Property FunctionalAccessRights As IEnumerable(Of RndvLcFa)
        End Class

#Region "Assignment Frequency Copy Helper Classes"

        ''' <summary>
        ''' Base for per-entity copiers. The base CopyAssignmentFrequencyData does nothing, so each
        ''' subclass decides which link sets to pass to HandleLinks.
        ''' </summary>
        Private MustInherit Class AssignmentFrequencyHandlerBase(Of T As IStatusChangingConfigurationEntity)


            Protected Sub HandleLinks(aLinksFromActiveObject As IEnumerable(Of IHasAssignmentFrequency), aLinksFromHistoricObject As IEnumerable(Of IHasAssignmentFrequency), aWhat As What)

                ' If there are no links on either side, nothing can be matched, so the active
                ' links are left as they are.
                If aLinksFromActiveObject Is Nothing OrElse aLinksFromActiveObject.Count <= 0 OrElse aLinksFromHistoricObject Is Nothing OrElse aLinksFromHistoricObject.Count <= 0 Then

                    Exit Sub

                End If

                For Each link In aLinksFromActiveObject
                    Dim link1 = link

                    ' A historic link matches only if all four frequency fields are equal. If
                    ' several historic links match, only the first one found is used.
                    Dim mathingHistoricLink = aLinksFromHistoricObject.FirstOrDefault(Function(x) x.FREQ_TP = link1.FREQ_TP AndAlso x.FREQ_UNIT = link1.FREQ_UNIT AndAlso x.FREQ_VAL = link1.FREQ_VAL AndAlso x.INVERT_FREQ = link1.INVERT_FREQ)

                    If mathingHistoricLink Is Nothing Then

                        Continue For

                    End If

                    ' copy values only if they have default value
                    If link1.LAST_CNT = 0 Then

                        link1.LAST_CNT = mathingHistoricLink.LAST_CNT

                    End If


                    ' The same default-only rule applies here: a missing schedule, or a LAST_VAL
                    ' that is Nothing or empty, is treated as unset. For example, an active link
                    ' with LAST_CNT 3 keeps its 3, but a LAST_SCHED of Nothing takes the historic
                    ' value.
                    If link1.LAST_SCHED Is Nothing Then

                        link1.LAST_SCHED = mathingHistoricLink.LAST_SCHED

                    End If

                    If link1.LAST_VAL Is Nothing OrElse link1.LAST_VAL = String.Empty Then

                        link1.LAST_VAL = mathingHistoricLink.LAST_VAL

                    End If

                    ' Every matched active link gets the audit code, even when none of its fields
                    ' changed. Unmatched links get no code. The cast requires the link to
                    ' implement IAuditable.
                    CType(link1, IAuditable).WHAT = aWhat.GetDescription

                Next link

            End Sub

            Public Overridable Sub CopyAssignmentFrequencyData(aActiveObject As T, aHistoricObject As T)
            End Sub
        End Class

        ''' <summary>
        ''' Handles the copying of assignment frequency data from history object to active object for sampletypes.
        ''' </summary>
        Private Class SampleTypeAssignmentFrequencyHandler
            Inherits AssignmentFrequencyHandlerBase(Of SampleTypeRecord)

            ''' <summary>
            ''' The context is needed because the sample-type-to-sample-type links are queried from
            ''' it rather than read from the record.
            ''' </summary>
            Public Sub New(aContext As RnD.Model.EF.RnDConnection)

                mContext = aContext

            End Sub

            Public Overrides Sub CopyAssignmentFrequencyData(aActiveObject As SampleTypeRecord, aHistoricObject As SampleTypeRecord)

                HandleLinks(aActiveObject.RndvStIps, aHistoricObject.RndvStIps, What.LSTIIP)


                HandleLinks(aActiveObject.RndvStPp, aHistoricObject.RndvStPp, What.LSTIPP)


                ' These links are looked up by each record's own ST and VERSION, so the active and
                ' historic versions each supply their own link set.
                HandleLinks((From x In mContext.RndvStSt
                             Where x.ST = aActiveObject.ST AndAlso x.VERSION = aActiveObject.VERSION), (From x In mContext.RndvStSt
                                                                                                        Where x.ST = aHistoricObject.ST AndAlso x.VERSION = aHistoricObject.VERSION), What.LSTIST)


            End Sub


            Private mContext As RnDConnection

        End Class

        ''' <summary>
        ''' Handles the copying of assignment frequency data from history object to active object for request type.
        ''' </summary>
        Private Class RequestTypeAssignmentFrequencyHandler
            Inherits AssignmentFrequencyHandlerBase(Of RequestTemplateRecord)

            ''' <summary>
            ''' Keeps the context for the request-type-to-request-type link query below.
            ''' </summary>
            Public Sub New(aContext As RnD.Model.EF.RnDConnection)

                mContext = aContext
            End Sub

            Public Overrides Sub CopyAssignmentFrequencyData(aActiveObject As RequestTemplateRecord, aHistoricObject As RequestTemplateRecord)

                HandleLinks(aActiveObject.RndvRtIp, aHistoricObject.RndvRtIp, What.LRTIIP)

                HandleLinks(aActiveObject.RndvRtSt, aHistoricObject.RndvRtSt, What.LRTIST)

                ' Same as the sample type case: each side's links are filtered by that record's RT
                ' and VERSION.
                HandleLinks((From x In mContext.RndvRtRt
                             Where x.RT = aActiveObject.RT AndAlso x.VERSION = aActiveObject.VERSION), (From x In mContext.RndvRtRt
                                                                                                        Where x.RT = aHistoricObject.RT AndAlso x.VERSION = aHistoricObject.VERSION), What.LRTIRT)
            End Sub


            Private mContext As RnDConnection

        End Class

#End Region


        ''' <summary>
        ''' Deserializes the text into a lifecycle DTO and loads the matching status-changing entity
        ''' through the current Session.
        ''' </summary>
        Private Function ResolveEntityFromDto(x As String) As IStatusChangingEntity
            Return $"{x}".Deserialize(Of IDTOWithLifecycle)().GetEntity(Of IStatusChangingEntity)(Session)
        End Function

        Private Function ResolveEntityFromDtoText(x As String) As IStatusChangingEntity
            Return $"{x}".Deserialize(Of IDTOWithLifecycle)().GetEntity(Of IStatusChangingEntity)(Session)
        End Function

        ''' <summary>
        ''' Checks the transition's functional access against the active user for the session's
        ''' database user, with Nothing and False as the other two arguments.
        ''' </summary>
        Private Function IsTransitionValid(x As Transition) As Boolean
            Return ValidateTransitionFA(x, Nothing, GetActiveUser(Session.User.DatabaseUser), False)
        End Function

        Private Function IsTransitionPermitted(x As Transition) As Boolean
            Return ValidateTransitionFA(x, Nothing, GetActiveUser(Session.User.DatabaseUser), False)
        End Function

    End Class
End Namespace
