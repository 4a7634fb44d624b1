' Applies an assignment event to one sample. The event's test plan items are split into parameter
' groups, parameters and methods, merged with what the sample already holds, and saved level by
' level: groups first, then each profile's parameters, then each parameter's methods. At every
' level the stored headers are reloaded as stubs flagged to keep their database values. Each new
' stub is inserted at the index that one of the three CalculatePosition overloads derives from the
' list and from stored sequences. Items whose parent can't be modified are logged and skipped.
#Region " Imports "

Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Sample
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces.EventHandler
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Common.Utilities
Imports RnD.Model.EF.ExtensionMethods
Imports LorriVio.Logger

#End Region

Namespace EventHandler
    Public Class AssignObjectEventHandler
        Inherits SessionObject
        Implements IEventHandler

#Region " Private Fields "

        ''' <summary>
        ''' The event being applied: ObjectId is the sample id, EventDetails carries the test plan
        ''' item lists, and UserName is passed into every mapped stub.
        ''' </summary>
        Private ReadOnly mEvent As EventData
        ''' <summary>
        ''' Helper caches, Nothing until the matching private property below first creates them.
        ''' </summary>
        Private mSampleParameterGroups As SampleParameterGroups
        Private mSampleParameters As SampleParameters
        Private mSampleParameterMethods As SampleParameterMethods
        Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(AssignObjectEventHandler))

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Only stores the event and logs; nothing is read or written until Process runs.
        ''' </summary>
        Public Sub New(aSession As ISession(Of RnDConnection), aEvent As EventData)
            MyBase.New(aSession)

            mEvent = aEvent

            sLogger.Info("AssignObjectEventHandler instance created.")
        End Sub

#End Region

#Region " Public Methods "

        Public Sub Process() Implements IEventHandler.Process
            ' Flattens every detail value into one list that all later queries filter by
            ' ObjectType; each value must be a List(Of TestPlanItemDTO) or the cast fails.
            Dim lStandardTests = New List(Of TestPlanItemDTO)()
            For Each lTestPlanItems As CustomKeyValuePair(Of String, Object) In mEvent.EventDetails
                lStandardTests.AddRange(CType(lTestPlanItems.Value, List(Of TestPlanItemDTO)))
            Next

            ' An event with no items does nothing, not even the final ALLOW_MODIFY update.
            If lStandardTests.Count > 0 Then
                Dim lSampleFound = Session.Context.RndvSc.FindFast(Session.Context, mEvent.ObjectId)

                ' Group items are mapped in ParameterProfileSeq order, which is also the order in
                ' which they are inserted below.
                Dim lParameterProfile = (From x In lStandardTests Where x.ObjectType = ObjectType.SampleParameterGroup Order By x.ParameterProfileSeq Select SampleParameterGroups.MapTestPlanItemToStub(lSampleFound, x, mEvent.UserName)).ToList()

                If lParameterProfile.Count > 0 Then
                    Dim lSampleParameterGroupHeaders = SampleParameterGroups.GetHeaders(mEvent.ObjectId)

                    ' The list saved is the stored headers plus the new groups; stored rows get
                    ' ModifyFlag.Assignment so their values are kept while they are saved again in
                    ' the new order.
                    Dim lParameterGroupsToSave = New List(Of ParameterGroupStub)()
                    'first add all existing headers
                    For Each lSampleParameterGroup In lSampleParameterGroupHeaders
                        Dim lParameterGroupStub = New ParameterGroupStub()
                        CustomMapper.Map(lSampleParameterGroup, lParameterGroupStub)
                        lParameterGroupStub.ModifyFlag = ModifyFlag.Assignment ' Keep DB value
                        lParameterGroupsToSave.Add(lParameterGroupStub)
                    Next

                    'calculate new parameter group position and add them to the save list
                    For Each lParameterGroupStub In lParameterProfile
                        ' Each insert changes the list, so each position is computed against a
                        ' list that already holds the groups inserted before it.
                        lParameterGroupsToSave.Insert(CalculatePosition(lParameterGroupsToSave, lParameterGroupStub), lParameterGroupStub)
                    Next

                    SampleParameterGroups.Save(lParameterGroupsToSave)
                End If

                ' Profiles are taken from parameter and method items only, so a profile that
                ' appears only as a group item gets no parameter pass; ParameterProfileId must be
                ' set on these items because .Value is read.
                Dim lParameterProfilesProcessed = From x In lStandardTests Where x.ObjectType = ObjectType.SampleTypeParameterProfile OrElse x.ObjectType = ObjectType.ParameterDefinitionMethodDefinition Select x.ParameterProfileId.Value Distinct

                For Each lParameterProfileId In lParameterProfilesProcessed
                    ' The matching group item, if any, supplies the assignment state used to map
                    ' this profile's parameters and methods.
                    Dim lProfile = lStandardTests.FirstOrDefault(Function(x) x.ObjectType = ObjectType.SampleParameterGroup AndAlso x.ParameterProfileId.Value = lParameterProfileId)
                    ' With no group item, the state stays at the enum's default value; it is reset
                    ' for each profile.
                    Dim lProfileState As ThreeState = Nothing
                    If lProfile IsNot Nothing Then
                        lProfileState = lProfile.AssignmentState
                    End If
                    Dim lParameterDefinitions = (From x In lStandardTests Where x.ObjectType = ObjectType.SampleTypeParameterProfile AndAlso x.ParameterProfileId.Value = lParameterProfileId Order By x.ParameterDefinitionSeq Select SampleParameters.MapTestPlanItemToStub(lSampleFound, x, lProfileState, mEvent.UserName)).ToList()

                    Dim lParameterDefinitionsToSave = New List(Of ParameterStub)()
                    For Each lParameter In lParameterDefinitions

                        ' We shouldn't ever have multiple profiles with the same values and therefore the same sequence
                        '   so for now I don't need to use the related profile
                        If lParameter.ParentModifyable Then
                            lParameterDefinitionsToSave.Add(lParameter)
                        Else
                            Dim lParameterGroup = Session.Context.RndvScPg.FindFast(Session.Context, lSampleFound.SC, lParameter.ParameterGroup, lParameter.ParameterGroupNode)
                            sLogger.InfoFormat("AFTP for Sample {0} failed: Parameter {1} can't be assinged because the parent Parameter Group {2}  is not modifyable.", lSampleFound.SC_VALUE, lParameter.ShortDescription, lParameterGroup.PG_SHORT_DESC)
                        End If

                    Next

                    If lParameterDefinitionsToSave.Any() Then
                        Dim lSampleParameterHeaders = New List(Of ParameterStub)
                        ' The first parameter item of the profile decides which stored headers are
                        ' loaded: those for its profile id and group node.
                        Dim lParameterDefinitionHeader = lStandardTests.First(Function(x) x.ObjectType = ObjectType.SampleTypeParameterProfile AndAlso x.ParameterProfileId.Value = lParameterProfileId)

                        'Try to load the existing parameter headers to preserve Profiles, unless Profile is going to restore to user selection
                        If lParameterDefinitionHeader.ParameterGroupNode IsNot Nothing AndAlso (lProfile Is Nothing OrElse (lProfile IsNot Nothing AndAlso lProfile.AssignmentState <> ThreeState.FromProject)) Then
                            Dim lSampleParameters = SampleParameters.GetHeaders(mEvent.ObjectId, lParameterDefinitionHeader.ParameterProfileId.Value, lParameterDefinitionHeader.ParameterGroupNode.Value)
                            For Each lSampleParameter In lSampleParameters
                                Dim lParameterStub = New ParameterStub()
                                CustomMapper.Map(lSampleParameter, lParameterStub)
                                lParameterStub.ModifyFlag = ModifyFlag.Assignment ' Keep DB value
                                lSampleParameterHeaders.Add(lParameterStub)
                            Next
                        End If

                        'calculate new parameter position and add them to the save list
                        For Each lParameterStub In lParameterDefinitionsToSave
                            ' The result can exceed the list length, because the parameter
                            ' overload may return a stored POSITION rather than a list index.
                            ' Example: with 2 headers and a returned POSITION of 3, the stub is
                            ' appended instead of inserted.
                            Dim lPosition = CalculatePosition(lSampleParameterHeaders, lParameterStub)
                            If lPosition <= lSampleParameterHeaders.Count Then
                                lSampleParameterHeaders.Insert(lPosition, lParameterStub)
                            Else
                                lSampleParameterHeaders.Add(lParameterStub) 'Sometimes we add then more than once
                            End If

                        Next

                        SampleParameters.Save(lSampleParameterHeaders)
                    End If

                    ' Definition ids come from every method item of the event, not just this
                    ' profile's; the method query below filters by profile again, so other
                    ' profiles' definitions map no methods here.
                    Dim lParameterProfilesForMethods = From x In lStandardTests Where x.ObjectType = ObjectType.ParameterDefinitionMethodDefinition Order By x.ParameterDefinitionSeq Select x.ParameterDefinitionId.Value Distinct

                    For Each lParameterDefinitionId In lParameterProfilesForMethods
                        Dim lParameterState = lStandardTests.FirstOrDefault(Function(x) x.ObjectType = ObjectType.SampleTypeParameterProfile AndAlso x.ParameterDefinitionId.Value = lParameterDefinitionId)
                        ' lProfileState is overwritten with the parameter item's state unless it
                        ' is already FromProject, and the new value carries over to later
                        ' definitions of this profile.
                        If lParameterState IsNot Nothing AndAlso lProfileState <> ThreeState.FromProject Then
                            lProfileState = lParameterState.AssignmentState
                        End If
                        Dim lMethodDefinitions = (From x In lStandardTests Where x.ObjectType = ObjectType.ParameterDefinitionMethodDefinition AndAlso x.ParameterProfileId.Value = lParameterProfileId AndAlso x.ParameterDefinitionId.Value = lParameterDefinitionId Order By x.MethodDefinitionSeq Select SampleParameterMethods.MapTestPlanItemToStub(lSampleFound, x, lProfileState, mEvent.UserName, lParameterDefinitions)).ToList()

                        Dim lMethodDefinitionsToSave = New List(Of MethodStub)()
                        For Each lMethod In lMethodDefinitions

                            ' Methods under a parameter that can't be modified are not saved; the
                            ' parameter is looked up only to name it in the log.
                            If lMethod.ParentModifyable Then
                                lMethodDefinitionsToSave.Add(lMethod)
                            Else
                                Dim lParameter = Session.Context.RndvScPa.FindFast(Session.Context, lSampleFound.SC, lMethod.ParameterGroup, lMethod.ParameterGroupNode, lMethod.Parameter, lMethod.ParameterNode)
                                sLogger.InfoFormat("AFTP for Sample {0} failed: Method {1} can't be assinged because the parent Parameter {2} is not modifyable.", lSampleFound.SC_VALUE, lMethod.ShortDescription, lParameter.PA_SHORT_DESC)
                            End If

                        Next

                        If lMethodDefinitionsToSave.Any() Then
                            Dim lSampleMethodHeaders = New List(Of MethodStub)()
                            Dim lParameterHeader = lStandardTests.First(Function(x) x.ObjectType = ObjectType.ParameterDefinitionMethodDefinition AndAlso x.ParameterProfileId.Value = lParameterProfileId AndAlso x.ParameterDefinitionId.Value = lParameterDefinitionId)

                            'Try to load the existing parameter headers to preserve Profiles, unless Profile is going to restore to user selection
                            If lParameterHeader.ParameterGroupNode IsNot Nothing AndAlso lParameterHeader.ParameterNode IsNot Nothing AndAlso (lParameterState Is Nothing OrElse (lParameterState IsNot Nothing AndAlso lProfileState <> ThreeState.FromProject)) Then
                                Dim lSampleMethods = SampleParameterMethods.GetHeaders(mEvent.ObjectId, lParameterHeader.ParameterProfileId, lParameterHeader.ParameterGroupNode, lParameterHeader.ParameterDefinitionId, lParameterHeader.ParameterNode).AsQueryable()
                                For Each lSampleMethod In lSampleMethods
                                    Dim lMethodStub = New MethodStub()
                                    CustomMapper.Map(lSampleMethod, lMethodStub)
                                    lMethodStub.ModifyFlag = ModifyFlag.Assignment ' Keep DB value
                                    lSampleMethodHeaders.Add(lMethodStub)
                                Next
                            End If


                            For Each lMethodStub In lMethodDefinitionsToSave
                                ' The sample id lets the method overload look up the sample
                                ' parameter and its stored method order.
                                lSampleMethodHeaders.Insert(CalculatePosition(lSampleMethodHeaders, lMethodStub, mEvent.ObjectId), lMethodStub)
                            Next

                            SampleParameterMethods.Save(lSampleMethodHeaders)
                        End If
                    Next
                Next

                ' ReSharper disable once PossibleInvalidOperationException
                lSampleFound.ALLOW_MODIFY = lSampleFound.RndvSs.ALLOW_MODIFY
            End If
        End Sub

#End Region

#Region " Private Methods "

        ''' <summary>
        ''' Returns the index where a group goes. That is right after the last list entry with the
        ''' same group and context; otherwise just before the first listed group that follows it in
        ''' the sample type's SEQ order; otherwise the end. Example: list [A, C], adding B, with
        ''' stored SEQs A=1, B=2, C=3. No B is listed, B's highest SEQ is 2, and the first later row
        ''' C sits at index 1, so B goes to 1.
        ''' </summary>
        Private Function CalculatePosition(aParameterGroups As List(Of ParameterGroupStub), aParameterGroupToAdd As ParameterGroupStub) As Integer
            Dim lLastInList = aParameterGroups.LastOrDefault(Function(x) x.ParameterGroup.Value = aParameterGroupToAdd.ParameterGroup.Value AndAlso x.Context = aParameterGroupToAdd.Context AndAlso x.ContextKey1 = aParameterGroupToAdd.ContextKey1 AndAlso x.ContextKey2 = aParameterGroupToAdd.ContextKey2 AndAlso x.ContextKey3 = aParameterGroupToAdd.ContextKey3 AndAlso x.ContextKey4 = aParameterGroupToAdd.ContextKey4 AndAlso x.ContextKey5 = aParameterGroupToAdd.ContextKey5)

            If lLastInList IsNot Nothing Then
                Return aParameterGroups.IndexOf(lLastInList) + 1
            Else
                ' The sample is looked up through the stub's SampleId to reach its sample type and
                ' version.
                Dim lSampleSt = Session.Context.RndvSc.FindFast(Session.Context, aParameterGroupToAdd.SampleId).RndvSt
                If Session.Context.RndvStPp.Any(Function(x) x.ST = lSampleSt.ST AndAlso x.VERSION = lSampleSt.VERSION AndAlso x.PP = aParameterGroupToAdd.ParameterGroup.Value AndAlso x.CONTEXT = aParameterGroupToAdd.Context AndAlso x.CONTEXT_KEY1 = aParameterGroupToAdd.ContextKey1 AndAlso x.CONTEXT_KEY2 = aParameterGroupToAdd.ContextKey2 AndAlso x.CONTEXT_KEY3 = aParameterGroupToAdd.ContextKey3 AndAlso x.CONTEXT_KEY4 = aParameterGroupToAdd.ContextKey4 AndAlso x.CONTEXT_KEY5 = aParameterGroupToAdd.ContextKey5) Then
                    ' If the group is linked to the sample type more than once, its highest SEQ is
                    ' used.
                    Dim lHighestSeqInDb = Session.Context.RndvStPp.Where(Function(x) x.ST = lSampleSt.ST AndAlso x.VERSION = lSampleSt.VERSION AndAlso x.PP = aParameterGroupToAdd.ParameterGroup.Value AndAlso x.CONTEXT = aParameterGroupToAdd.Context AndAlso x.CONTEXT_KEY1 = aParameterGroupToAdd.ContextKey1 AndAlso x.CONTEXT_KEY2 = aParameterGroupToAdd.ContextKey2 AndAlso x.CONTEXT_KEY3 = aParameterGroupToAdd.ContextKey3 AndAlso x.CONTEXT_KEY4 = aParameterGroupToAdd.ContextKey4 AndAlso x.CONTEXT_KEY5 = aParameterGroupToAdd.ContextKey5).OrderByDescending(Function(x) x.SEQ).FirstOrDefault

                    ' Later rows are scanned in ascending SEQ across all groups of the sample
                    ' type, and the first one with a listed entry decides.
                    For Each lParameterGroupAfter In Session.Context.RndvStPp.Where(Function(x) x.ST = lSampleSt.ST AndAlso x.VERSION = lSampleSt.VERSION AndAlso x.SEQ > lHighestSeqInDb.SEQ).OrderBy(Function(x) x.SEQ)
                        ' Among several nodes of that group, the one with the highest
                        ' ParameterGroupNode is taken, and the new group goes just before it.
                        Dim lNext = aParameterGroups.Where(Function(x) x.ParameterGroup.Value = lParameterGroupAfter.PP AndAlso x.Context = lParameterGroupAfter.CONTEXT AndAlso x.ContextKey1 = lParameterGroupAfter.CONTEXT_KEY1 AndAlso x.ContextKey2 = lParameterGroupAfter.CONTEXT_KEY2 AndAlso x.ContextKey3 = lParameterGroupAfter.CONTEXT_KEY3 AndAlso x.ContextKey4 = lParameterGroupAfter.CONTEXT_KEY4 AndAlso x.ContextKey5 = lParameterGroupAfter.CONTEXT_KEY5).OrderByDescending(Function(x) x.ParameterGroupNode).FirstOrDefault

                        If lNext IsNot Nothing Then

                            Return aParameterGroups.IndexOf(lNext)
                        End If
                    Next
                End If

                ' Reached when there is no sample type link or no listed successor, so the group
                ' is appended.
                Return aParameterGroups.Count
            End If
        End Function

        Private Function CalculatePosition(aParameters As List(Of ParameterStub), aParameterToAdd As ParameterStub) As Integer
            ' When this exact parameter is not linked to the profile version with the same
            ' context, it is appended.
            If Not Session.Context.RndvPpPr.Any(Function(x) x.PP = aParameterToAdd.ParameterGroup.Value AndAlso x.VERSION = aParameterToAdd.ParameterProfileVersion.Value AndAlso x.CONTEXT = aParameterToAdd.Context AndAlso x.CONTEXT_KEY1 = aParameterToAdd.ContextKey1 AndAlso x.CONTEXT_KEY2 = aParameterToAdd.ContextKey2 AndAlso x.CONTEXT_KEY3 = aParameterToAdd.ContextKey3 AndAlso x.CONTEXT_KEY4 = aParameterToAdd.ContextKey4 AndAlso x.CONTEXT_KEY5 = aParameterToAdd.ContextKey5 AndAlso x.PR = aParameterToAdd.Parameter.Value) Then
                Return aParameters.Count
            End If

            ' This list ignores context and holds every parameter row of the profile version,
            ' sorted by POSITION.
            Dim lPrProfilePositionsInDb = Session.Context.RndvPpPr.Where(Function(x) x.PP = aParameterToAdd.ParameterGroup.Value AndAlso x.VERSION = aParameterToAdd.ParameterProfileVersion.Value).OrderBy(Function(x) x.POSITION).ToList


            ' A parameter linked once goes just before the first listed parameter whose stored
            ' POSITION is higher, taking that parameter's highest node.
            If lPrProfilePositionsInDb.Where(Function(x) x.PR = aParameterToAdd.Parameter.Value).Count() = 1 Then
                Dim lPrPpDto = lPrProfilePositionsInDb.FirstOrDefault(Function(x) x.PR = aParameterToAdd.Parameter.Value)

                For Each lLowerInDb In lPrProfilePositionsInDb.Where(Function(x) x.POSITION > lPrPpDto.POSITION).OrderBy(Function(x) x.POSITION)
                    Dim lPrevious = aParameters.Where(Function(x) x.Parameter.Value = lLowerInDb.PR).OrderByDescending(Function(x) x.ParameterNode).FirstOrDefault

                    If lPrevious IsNot Nothing Then
                        Return aParameters.IndexOf(lPrevious)
                    End If
                Next
            ElseIf aParameters.Any(Function(x) x.Parameter.Value = aParameterToAdd.Parameter.Value) Then
                For Each lParameterheader In aParameters
                    lPrProfilePositionsInDb.Remove(lPrProfilePositionsInDb.FirstOrDefault(Function(x) x.PR = lParameterheader.Parameter.Value))
                Next

                If lPrProfilePositionsInDb.Any(Function(x) x.PR = aParameterToAdd.Parameter.Value) Then
                    Return Convert.ToInt32(lPrProfilePositionsInDb.FirstOrDefault(Function(x) x.PR = aParameterToAdd.Parameter.Value).POSITION)
                End If
            End If

            ' Also reached when a parameter linked once has no listed successor, or a parameter
            ' linked several times is not listed yet.
            Return aParameters.Count
        End Function

        ''' <summary>
        ''' Works like the group overload but matches on method id only. The method goes after the
        ''' last listed copy of the same method; otherwise before the first listed method that the
        ''' parameter definition puts at a higher POSITION; otherwise at the end.
        ''' </summary>
        Private Function CalculatePosition(aMethods As List(Of MethodStub), aMethodToAdd As MethodStub, aSample As Decimal?) As Integer
            Dim lLastInList = aMethods.LastOrDefault(Function(x) x.Method.Value = aMethodToAdd.Method.Value)

            If lLastInList IsNot Nothing Then
                Return aMethods.IndexOf(lLastInList) + 1
            Else
                ' The sample parameter is found from the stub's group, parameter and node values,
                ' all of which must be set; its parameter definition holds the stored method
                ' order.
                Dim lParameter = Session.Context.RndvScPa.FindFast(Session.Context, aSample.Value, aMethodToAdd.ParameterGroup.Value, aMethodToAdd.ParameterGroupNode.Value, aMethodToAdd.Parameter.Value, aMethodToAdd.ParameterNode.Value).RndvPr
                If lParameter IsNot Nothing Then
                    If lParameter.RndvPrMt.Any(Function(x) x.MT = aMethodToAdd.Method.Value) Then
                        ' For a method linked more than once, its highest POSITION is used.
                        Dim lHighestPosition = lParameter.RndvPrMt.Where(Function(x) x.MT = aMethodToAdd.Method.Value).OrderByDescending(Function(x) x.POSITION).FirstOrDefault

                        For Each lHigherPositionInDb In lParameter.RndvPrMt.Where(Function(x) x.POSITION > lHighestPosition.POSITION).OrderBy(Function(x) x.POSITION)
                            ' Of several nodes of the following method, the one with the highest
                            ' NodeNumber is chosen, and the new method goes just before it.
                            Dim lNext = aMethods.Where(Function(x) x.Method.Value = lHigherPositionInDb.MT).OrderByDescending(Function(x) x.NodeNumber).FirstOrDefault

                            If lNext IsNot Nothing Then
                                Return aMethods.IndexOf(lNext)
                            End If
                        Next
                    End If
                End If
            End If

            Return aMethods.Count
        End Function
#End Region

#Region " Private Properties "

        Private ReadOnly Property SampleParameterGroups As SampleParameterGroups
            Get
                ' Created on first access with the current Session and reused afterwards; the
                ' other two helper properties work the same way.
                If mSampleParameterGroups Is Nothing Then mSampleParameterGroups = New SampleParameterGroups(Session)
                Return mSampleParameterGroups
            End Get
        End Property

        Private ReadOnly Property SampleParameters As SampleParameters
            Get
                If mSampleParameters Is Nothing Then mSampleParameters = New SampleParameters(Session)
                Return mSampleParameters
            End Get
        End Property

        Private ReadOnly Property SampleParameterMethods As SampleParameterMethods
            Get
                If mSampleParameterMethods Is Nothing Then mSampleParameterMethods = New SampleParameterMethods(Session)
                Return mSampleParameterMethods
            End Get
        End Property

#End Region

    End Class
End Namespace
