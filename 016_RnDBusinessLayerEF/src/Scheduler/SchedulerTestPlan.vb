' Stores, reads and converts the test plan of a scheduler event: a tree of sample type, parameter
' profile, parameter definition and method rows, kept as flat rows linked by parent IDs.
' UpdateAssignedTestPlan replaces an event's rows by walking the incoming DTOs level by level
' through ProcessTestPlan, which gives each row a fresh sequence ID and relinks the children to
' it. GetTestPlan loads the rows as DTOs with their descriptions. GetCopyOfTestPlan renumbers
' those DTOs with negative temporary IDs so they can be saved again as new items.
' GetTestPlanForAssignment flattens the stored tree below its first sample type row into
' assignment items through ProcessFlatList.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF

Namespace Scheduler
    Public Class SchedulerTestPlan
        Inherits RnD.BusinessLayer.EF.Base.BusinessObject

        Public Sub New(aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

        Public Sub UpdateAssignedTestPlan(aNewEvent As RnD.BusinessLayer.Interfaces.Model.SchedulerEventFullDTO)
            ' Negative IDs mark items that are not yet stored, as GetCopyOfTestPlan produces them.
            ' Only then is the event's plan rebuilt; otherwise the stored rows are left as they
            ' are.
            If aNewEvent.TestPlan.Any(Function(x) x.ID < 0) Then
                ' All stored rows of the event are removed first, so the rebuilt tree fully
                ' replaces the old one. The removal and the AddRange below are only staged in the
                ' EF context here.
                Me.Session.Context.RndvSchEvTestPlan.RemoveRange(From x In Me.Session.Context.RndvSchEvTestPlan Where x.EV = aNewEvent.ID.Value)

                '   default selection levels (20: State, 11: Parameters profiles, 9: Parameters definitions, 25: Methods)
                Dim testPlanToSave = ProcessTestPlan(aNewEvent.ID.Value, 0, New ObjectType() {ObjectType.SampleType, ObjectType.ParameterProfile, ObjectType.ParameterDefinition, ObjectType.MethodDefinition}, Nothing, Nothing, aNewEvent.TestPlan)

                Me.Session.Context.RndvSchEvTestPlan.AddRange(testPlanToSave)
            End If
        End Sub

        Public Function GetTestPlan(aEventId As Decimal) As IEnumerable(Of RnD.BusinessLayer.Interfaces.Model.SchedulerEventTestPlanDTO)
            ' ToList materialises the rows, so the description loop below edits the same DTO
            ' objects that are returned. GetCopyOfTestPlan relies on this when it walks the result
            ' twice.
            Dim result = (From x In Me.Session.Context.RndvSchEvTestPlan Where x.EV = aEventId).Select(RnD.BusinessLayer.EF.ModelAssemblers.SchedulerAssembler.SchedulerEventTestPlan).ToList

            For Each testPlan As RnD.BusinessLayer.Interfaces.Model.SchedulerEventTestPlanDTO In result
                Dim testPlanTextInfo As IHasDescriptions = Nothing

                ' Each type reads its text from its own table, and only from an active row. A
                ' parameter profile must also match the context and all five context keys. Other
                ' types, and rows with no match, keep whatever descriptions the assembler gave
                ' them.
                Select Case testPlan.ObjectType
                    Case ObjectType.SampleType
                        testPlanTextInfo = (From x In Me.Session.Context.RndvSt Where x.ST = testPlan.ObjectId AndAlso x.ACTIVE = NullableBool.True).FirstOrDefault
                    Case ObjectType.ParameterProfile
                        testPlanTextInfo = (From x In Me.Session.Context.RndvPp Where x.PP = testPlan.ObjectId AndAlso x.ACTIVE = NullableBool.True AndAlso x.CONTEXT = testPlan.ObjectContext.Value AndAlso x.CONTEXT_KEY1 = testPlan.ObjectContextKey1 AndAlso x.CONTEXT_KEY2 = testPlan.ObjectContextKey2 AndAlso x.CONTEXT_KEY3 = testPlan.ObjectContextKey3 AndAlso x.CONTEXT_KEY4 = testPlan.ObjectContextKey4 AndAlso x.CONTEXT_KEY5 = testPlan.ObjectContextKey5).FirstOrDefault
                    Case ObjectType.ParameterDefinition
                        testPlanTextInfo = (From x In Me.Session.Context.RndvPr Where x.PR = testPlan.ObjectId AndAlso x.ACTIVE = NullableBool.True).FirstOrDefault
                    Case ObjectType.MethodDefinition
                        testPlanTextInfo = (From x In Me.Session.Context.RndvMt Where x.MT = testPlan.ObjectId AndAlso x.ACTIVE = NullableBool.True).FirstOrDefault
                End Select

                If testPlanTextInfo IsNot Nothing Then
                    testPlan.Description = testPlanTextInfo.DESCRIPTION
                    testPlan.ShortDescription = testPlanTextInfo.SHORT_DESC
                End If
            Next

            Return result.AsEnumerable
        End Function

        ''' <summary>
        ''' Recursively copies the DTO tree into new entity rows, handling one hierarchy level per
        ''' call. It works depth first, so each row is directly followed by its descendants. Items
        ''' whose type doesn't match their level, or whose parent isn't selected, are not saved.
        ''' Example: a sample type with ID -1 and no parent, and a profile with parent -1. Level 0
        ''' saves the sample type with a new ID N, then level 1 saves the profile with PARENT_ID N.
        ''' </summary>
        Private Function ProcessTestPlan(aEventId As Decimal, aLevel As Integer, aTypeHierarchy() As ObjectType, aOldParentId As Decimal?, aNewParentId As Decimal?, aTestPlan As IEnumerable(Of RnD.BusinessLayer.Interfaces.Model.SchedulerEventTestPlanDTO)) As List(Of RndvSchEvTestPlan)
            Dim result As New List(Of RndvSchEvTestPlan)
            ' Past the last level there is nothing deeper to collect, which ends the recursion.
            If aLevel = aTypeHierarchy.Length Then
                Return result
            End If

            ' At the root level, where there is no old parent, only items without a ParentId are
            ' taken. Below it, only items whose ParentId equals the parent's DTO ID are taken.
            For Each item In aTestPlan.Where(Function(x) ((aOldParentId.HasValue AndAlso x.ObjectType = aTypeHierarchy(aLevel) AndAlso x.ParentId.HasValue AndAlso x.ParentId.Value = aOldParentId.Value) OrElse (Not aOldParentId.HasValue AndAlso x.ObjectType = aTypeHierarchy(aLevel) AndAlso Not x.ParentId.HasValue)))
                ' The sequence ID is drawn before recursing because the children store it as their
                ' PARENT_ID.
                Dim itemToSave As New RndvSchEvTestPlan With {
                        .ID = SequenceGenerator.GetSequence(Of RndvSchEvTestPlan),
                        .EV = aEventId,
                        .OBJ_CONTEXT = item.ObjectContext,
                        .OBJ_CONTEXT_KEY1 = item.ObjectContextKey1,
                        .OBJ_CONTEXT_KEY2 = item.ObjectContextKey2,
                        .OBJ_CONTEXT_KEY3 = item.ObjectContextKey3,
                        .OBJ_CONTEXT_KEY4 = item.ObjectContextKey4,
                        .OBJ_CONTEXT_KEY5 = item.ObjectContextKey5,
                        .OBJ_ID = item.ObjectId,
                        .OBJ_NODE = item.ObjectNode,
                        .OBJ_TYPE = item.ObjectType,
                        .OBJ_VERSION = item.ObjectVersion,
                        .PARENT_ID = aNewParentId,
                        .ASSIGNMENT_STATE = item.AssignmentState,
                        .HAS_CHILDREN = item.HasChildren,
                        .IS_DEFINITION = item.IsDefintion,
                        .LOADED = item.Loaded
                    }
                result.Add(itemToSave)
                ' The child search uses the DTO's old ID, since the incoming ParentIds refer to
                ' those IDs, while the new rows link to the new ID.
                result.AddRange(ProcessTestPlan(aEventId, aLevel + 1, aTypeHierarchy, item.ID, itemToSave.ID, aTestPlan))
            Next

            Return result
        End Function

        ''' <summary>
        ''' Only the first sample type row serves as the root. Rows under any other sample type row
        ''' aren't returned, and with no sample type row the list is empty.
        ''' </summary>
        Public Function GetTestPlanForAssignment(aEvent As RndvSchEv) As List(Of ITestPlanItem)
            Dim testPlanList As New List(Of ITestPlanItem)

            ' ToList makes a separate list, so the removals in ProcessFlatList don't touch the
            ' event's collection.
            Dim testPlanWithoutState = aEvent.RndvSchEvTestPlan.Where(Function(x) x.OBJ_TYPE <> ObjectType.SampleType).ToList
            Dim testPlanStateLvl = aEvent.RndvSchEvTestPlan.FirstOrDefault(Function(x) x.OBJ_TYPE = ObjectType.SampleType)

            If testPlanStateLvl IsNot Nothing Then
                testPlanList.AddRange(ProcessFlatList(testPlanWithoutState, testPlanStateLvl.ID, Nothing))
            End If

            Return testPlanList
        End Function

        ''' <summary>
        ''' Turns the rows under aParentId into assignment items depth first, each item followed by
        ''' its descendants. Each level copies the identifiers of the levels above it from aParent,
        ''' so a method item carries its profile's, its definition's and its own IDs, sequences and
        ''' nodes.
        ''' </summary>
        Private Function ProcessFlatList(aTestPlanItems As List(Of RndvSchEvTestPlan), aParentId As Decimal, aParent As ITestPlanItem) As IEnumerable(Of ITestPlanItem)
            Dim result As New List(Of ITestPlanItem)
            Dim items = aTestPlanItems.Where(Function(x) x.PARENT_ID.Value = aParentId).ToList

            ' i numbers siblings in list order and becomes the Seq of this level. For example, a
            ' profile's two parameter definitions get ParameterDefinitionSeq 0 and 1, and both
            ' keep the profile's ParameterProfileSeq.
            Dim i As Integer = 0
            For Each item In items
                ' Assignment state always starts as Undefined, whatever was stored, and missing
                ' flags default to False.
                Dim itemToReturn As New RnD.BusinessLayer.Interfaces.Model.TestPlanItemDTO With {
                        .ObjectType = item.OBJ_TYPE,
                        .Context = item.OBJ_CONTEXT,
                        .ContextKey1 = item.OBJ_CONTEXT_KEY1,
                        .ContextKey2 = item.OBJ_CONTEXT_KEY2,
                        .ContextKey3 = item.OBJ_CONTEXT_KEY3,
                        .ContextKey4 = item.OBJ_CONTEXT_KEY4,
                        .ContextKey5 = item.OBJ_CONTEXT_KEY5,
                        .Version = item.OBJ_VERSION,
                        .AssignmentState = ThreeState.Undefined,
                        .Loaded = If(item.LOADED, False),
                        .HasChildren = If(item.HAS_CHILDREN, False),
                        .IsDefinition = If(item.IS_DEFINITION, False)
                    }
                With itemToReturn
                    Select Case item.OBJ_TYPE
                        Case ObjectType.ParameterProfile
                            .ParameterProfileId = item.OBJ_ID
                            .ParameterProfileSeq = i
                            .ParameterGroupNode = item.OBJ_NODE
                        Case ObjectType.ParameterDefinition
                            .ParameterProfileId = aParent.ParameterProfileId
                            .ParameterProfileSeq = aParent.ParameterProfileSeq
                            .ParameterGroupNode = aParent.ParameterGroupNode
                            .ParameterDefinitionId = item.OBJ_ID
                            .ParameterDefinitionSeq = i
                            .ParameterNode = item.OBJ_NODE
                        Case ObjectType.MethodDefinition
                            .ParameterProfileId = aParent.ParameterProfileId
                            .ParameterProfileSeq = aParent.ParameterProfileSeq
                            .ParameterGroupNode = aParent.ParameterGroupNode
                            .ParameterDefinitionId = aParent.ParameterDefinitionId
                            .ParameterDefinitionSeq = aParent.ParameterDefinitionSeq
                            .ParameterNode = aParent.ParameterNode
                            .MethodDefinitionId = item.OBJ_ID
                            .MethodDefinitionSeq = i
                            .MethodNode = item.OBJ_NODE
                    End Select
                End With
                i = i + 1

                ' Removing a handled row shrinks the list searched by later calls. It doesn't
                ' disturb this loop, which runs over the separate items list.
                aTestPlanItems.Remove(item)

                result.Add(itemToReturn)
                result.AddRange(ProcessFlatList(aTestPlanItems, item.ID, itemToReturn))
            Next

            Return result
        End Function

        ''' <summary>
        ''' Loads the event's plan and gives each item a temporary negative ID, -1, -2 and so on in
        ''' load order, then points each ParentId at its parent's new ID. Example: items 501 and
        ''' 502, with 502 under 501, become -1 and -2, and the second gets ParentId -1. The negative
        ''' IDs make UpdateAssignedTestPlan rebuild the plan when it receives this copy. A ParentId
        ''' not found in the map is kept as it is, and a repeated ID would make Add throw.
        ''' </summary>
        Friend Function GetCopyOfTestPlan(aEventId As Decimal) As IEnumerable(Of RnD.BusinessLayer.Interfaces.Model.SchedulerEventTestPlanDTO)
            Dim copyTestPlanIDs As New Dictionary(Of Decimal, Decimal)
            Dim tmpId As Decimal = -1

            Dim testplan = GetTestPlan(aEventId)
            For Each testPlanItem In testplan
                copyTestPlanIDs.Add(testPlanItem.ID, tmpId)
                testPlanItem.ID = tmpId
                tmpId = tmpId - 1
            Next

            For Each item In testplan
                If item.ParentId.HasValue AndAlso copyTestPlanIDs.ContainsKey(item.ParentId.Value) Then
                    item.ParentId = copyTestPlanIDs(item.ParentId.Value)
                End If
            Next

            Return testplan
        End Function

    End Class
End Namespace
