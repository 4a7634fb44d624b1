Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common
Imports RnD.Common.AssignmentFrequency
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Sample

    ''' <summary>
    ''' The methods of a sample parameter (RndvScMe): read, created from the parameter definition's
    ''' method links (RndvPrMt), saved from method stubs, reanalysed, completed and cancelled. The
    ''' sibling of SampleParameters one level down; method cells are handled by SampleMethodCells.
    ''' </summary>
    Partial Public Class SampleParameterMethods
        Inherits SavableBusinessObject(Of ParameterStub, MethodStub, MethodFullDTO)
        Implements ISampleParameterMethods

        ''' <summary>
        ''' Shared by every instance; ReanalyseMethod writes to it when a method has no execution
        ''' start date and is returned unchanged.
        ''' </summary>
        Private Shared ReadOnly Log As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(SampleParameterMethods))

        ''' <summary>
        ''' Instance fields, not Shared, so each SampleParameterMethods object holds its own
        ''' helpers, all bound to its own session.
        ''' </summary>
        Private mTimeZone As Timezone.TimeZone
        Private mAttributes As SampleParameterMethodAttributes
        Private mAccessRights As SampleParameterMethodAccessRights
        Private mMethodCells As SampleMethodCells
        Private mValueList As MethodDefinition.MethodCellValueList
        Private mAssignmentFrequency As AssignmentFrequency.AssignmentFrequency
        Private mCompetences As SampleMethodCompetences
        Private mDynamicQuery As DynamicQueryHelper

        ''' <summary>
        ''' Friend, so only code in this assembly constructs it; the session handed to the base is
        ''' the one every helper property below passes on.
        ''' </summary>
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#Region "Lazy loaded dependencies"

        ''' <summary>
        ''' Each helper is created on first use, bound to this object's Session, and reused after that.
        ''' </summary>
        Private ReadOnly Property TimeZone As Timezone.TimeZone
            Get
                If mTimeZone Is Nothing Then mTimeZone = New Timezone.TimeZone(Session)
                Return mTimeZone
            End Get
        End Property

        Private ReadOnly Property Attributes As SampleParameterMethodAttributes
            Get
                If mAttributes Is Nothing Then mAttributes = New SampleParameterMethodAttributes(Session)
                Return mAttributes
            End Get
        End Property

        Private ReadOnly Property AccessRights As SampleParameterMethodAccessRights
            Get
                If mAccessRights Is Nothing Then mAccessRights = New SampleParameterMethodAccessRights(Session)
                Return mAccessRights
            End Get
        End Property

        Private ReadOnly Property MethodCells As SampleMethodCells
            Get
                If mMethodCells Is Nothing Then mMethodCells = New SampleMethodCells(Session)
                Return mMethodCells
            End Get
        End Property

        ''' <summary>
        ''' Friend, unlike the other helpers, so other classes of this assembly can reach the same
        ''' cached value-list instance.
        ''' </summary>
        Friend ReadOnly Property ValueList As MethodDefinition.MethodCellValueList
            Get
                If mValueList Is Nothing Then mValueList = New MethodDefinition.MethodCellValueList(Session)
                Return mValueList
            End Get
        End Property

        Private ReadOnly Property AssignmentFrequency As AssignmentFrequency.AssignmentFrequency
            Get
                If mAssignmentFrequency Is Nothing Then mAssignmentFrequency = New AssignmentFrequency.AssignmentFrequency(Session)
                Return mAssignmentFrequency
            End Get
        End Property

        Private ReadOnly Property Competences As SampleMethodCompetences
            Get
                If mCompetences Is Nothing Then mCompetences = New SampleMethodCompetences(Session)
                Return mCompetences
            End Get
        End Property

        Private ReadOnly Property DynamicQueryHelper As DynamicQueryHelper
            Get
                If mDynamicQuery Is Nothing Then mDynamicQuery = New DynamicQueryHelper(Session)
                Return mDynamicQuery
            End Get
        End Property

#End Region

#Region "Reading"

        ''' <summary>
        ''' The seven values are passed to FindFast in key order SC, PG, PGNODE, PA, PANODE, ME,
        ''' MENODE; every caller in this class treats a Nothing result as a missing method.
        ''' </summary>
        Private Function FindMethod(aSampleId As Decimal?, aParameterGroup As Decimal?, aParameterGroupNode As Decimal?, aParameter As Decimal?, aParameterNode As Decimal?, aMethodId As Decimal?, aMethodNode As Decimal?) As RndvScMe
            Return Session.Context.RndvScMe.FindFast(Session.Context, aSampleId, aParameterGroup, aParameterGroupNode, aParameter, aParameterNode, aMethodId, aMethodNode)
        End Function

        Private Function QueryMethods(aSampleId As Decimal?, aParameterGroup As Decimal?, aParameterGroupNode As Decimal?, aParameter As Decimal?, aParameterNode As Decimal?) As IQueryable(Of RndvScMe)
            ' Each key is read with .Value, so all five must be set; sorting on MENODE gives node
            ' 1 before node 2, and that order is what GetMethods turns into positions.
            Return Session.Context.RndvScMe.Where(Function(x) x.SC = aSampleId.Value AndAlso x.PG = aParameterGroup.Value AndAlso x.PGNODE = aParameterGroupNode.Value AndAlso
                                                      x.PA = aParameter.Value AndAlso x.PANODE = aParameterNode.Value).OrderBy(Function(x) x.MENODE)
        End Function

        ''' <summary>
        ''' A method with its attributes, access rights and, when asked for, its method cells.
        ''' </summary>
        Private Function ToFull(aMethod As RndvScMe, aIncludeMethodCells As Boolean, aLayoutFields As List(Of String)) As MethodFullDTO
            ' ReanalysisAllowed reads ExecutionStartDate and AllowModify from the mapped DTO, so
            ' it has to run after the map.
            Dim lResult = CustomMapper.Map(aMethod, New MethodFullDTO)
            lResult.ReanalysisAllowed = ReanalysisAllowed(lResult)
            ' Without layout fields every attribute of the method is loaded; with them, only the
            ' attributes the layout names.
            lResult.Attributes = If(aLayoutFields Is Nothing,
                                    Attributes.GetAll(aMethod.SC, aMethod.PG, aMethod.PGNODE, aMethod.PA, aMethod.PANODE, aMethod.ME, aMethod.MENODE),
                                    Attributes.GetAllFromLayout(aMethod.SC, aMethod.PG, aMethod.PGNODE, aMethod.PA, aMethod.PANODE, aMethod.ME, aMethod.MENODE, aLayoutFields))
            lResult.AccessRights = AccessRights.GetHeaders(aMethod.SC, aMethod.PG, aMethod.PGNODE, aMethod.PA, aMethod.PANODE, aMethod.ME, aMethod.MENODE)
            ' Set even when the cells themselves are not loaded, so a caller can tell that cells
            ' exist without fetching them.
            lResult.IsMethodCellsGenerated = aMethod.RndvScMeCell.Any()
            If aIncludeMethodCells Then
                lResult.MethodCells = MethodCells.GetAll(aMethod.SC, aMethod.PG, aMethod.PGNODE, aMethod.PA, aMethod.PANODE, aMethod.ME, aMethod.MENODE).ToList()
            End If
            Return lResult
        End Function

        Public Function GetAll(aSampleId As Decimal?, aParameterGroupId As Decimal?, aParameterGroupNode As Decimal?, aParameterId As Decimal?, aParameterNode As Decimal?, Optional aIncludeMethodCells As Boolean = True, Optional aLayoutFields As List(Of String) = Nothing) As IEnumerable(Of MethodFullDTO) Implements ISampleParameterMethods.GetAll
            ' ToList runs the database query first, so ToFull, which calls other helpers that a
            ' query provider could not translate, runs in memory once per row.
            Return QueryMethods(aSampleId, aParameterGroupId, aParameterGroupNode, aParameterId, aParameterNode).ToList().
                Select(Function(x) ToFull(x, aIncludeMethodCells, aLayoutFields)).ToList()
        End Function

        Public Function GetHeaders(aSampleId As Decimal?, aParameterGroupId As Decimal?, aParameterGroupNode As Decimal?, aParameterId As Decimal?, aParameterNode As Decimal?) As List(Of MethodFullDTO) Implements ISampleParameterMethods.GetHeaders
            ' Headers carry only the mapped columns: no attributes, access rights, cells or
            ' ReanalysisAllowed flag.
            Return QueryMethods(aSampleId, aParameterGroupId, aParameterGroupNode, aParameterId, aParameterNode).ToList().
                Select(Function(x) CustomMapper.Map(x, New MethodFullDTO)).ToList()
        End Function

        Friend Function GetHeader(aSampleId As Decimal?, aParameterGroup As Decimal?, aParameterGroupNode As Decimal?, aParameter As Decimal?, aParameterNode As Decimal?, aMethodId As Decimal?, aMethodNode As Decimal?) As MethodHeaderDTO
            Dim lMethod = FindMethod(aSampleId, aParameterGroup, aParameterGroupNode, aParameter, aParameterNode, aMethodId, aMethodNode)
            ' Returns Nothing for a missing method, where GetMethod throws instead.
            Return If(lMethod Is Nothing, Nothing, CustomMapper.Map(lMethod, New MethodHeaderDTO))
        End Function

        Public Function GetMethod(aSampleId As Decimal?, aParameterGroup As Decimal?, aParameterGroupNode As Decimal?, aParameter As Decimal?, aParameterNode As Decimal?, aMethodId As Decimal?, aMethodNode As Decimal?) As MethodFullDTO Implements ISampleParameterMethods.GetMethod
            Dim lMethod = FindMethod(aSampleId, aParameterGroup, aParameterGroupNode, aParameter, aParameterNode, aMethodId, aMethodNode)
            If lMethod Is Nothing Then
                Throw New BusinessException(GetTranslatedException("MethodNotFound"))
            End If
            ' Always includes cells and all attributes, since no layout filter is given.
            Dim lResult = ToFull(lMethod, True, Nothing)
            ' Certification is checked for the session user against the method's definition id and
            ' version, and training mode against the sample.
            lResult.CompetenceCertified = Competences.CheckCertification(lMethod.ME, lMethod.MT_VERSION, Session.User.UserId)
            lResult.TrainingMode = Competences.IsTrainingRequest(lMethod.SC)
            Return lResult
        End Function

        ''' <summary>
        ''' The methods of a parameter as the assignment dialog shows them: one row per sample method.
        ''' </summary>
        Public Function GetMethods(aSampleId As Decimal?, aParameterGroup As Decimal?, aParameterGroupNode As Decimal?, aParameter As Decimal?, aParameterNode As Decimal?) As IEnumerable(Of MixedMethodDTO) Implements ISampleParameterMethods.GetMethods
            ' The index overload of Select makes Position the row number after ordering by MENODE,
            ' so the first method gets 0; the method id doubles as the definition id, and
            ' SetMethodsForAssignment sorts by Position to restore this order.
            Return QueryMethods(aSampleId, aParameterGroup, aParameterGroupNode, aParameter, aParameterNode).ToList().
                Select(Function(x, i) New MixedMethodDTO With {
                    .Sample = x.SC, .ParameterGroup = x.PG, .ParameterGroupNode = x.PGNODE, .Parameter = x.PA, .ParameterNode = x.PANODE,
                    .Method = x.ME, .MethodNode = x.MENODE, .MethodDefinition = x.ME, .MethodDefinitionVersion = x.MT_VERSION,
                    .ShortDescription = x.SHORT_DESC, .Description = x.DESCRIPTION, .Position = i}).ToList()
        End Function

        ''' <summary>
        ''' The earlier runs of a method (RndvRScMe), newest first.
        ''' </summary>
        Public Function GetMethodReAnalysis(aSampleId As Decimal, aParameterGroupId As Decimal, aParameterGroupNode As Decimal, aParameterId As Decimal, aParameterNode As Decimal, aMethodId As Decimal, aMethodNode As Decimal) As List(Of MethodHeaderDTO) Implements ISampleParameterMethods.GetMethodReAnalysis
            ' Newest first means reanalysis numbers 0, 1 and 2 come back as 2, 1, 0; ToList runs
            ' the query before the projection builds DTOs in memory.
            Return Session.Context.RndvRScMe.Where(Function(x) x.SC = aSampleId AndAlso x.PG = aParameterGroupId AndAlso x.PGNODE = aParameterGroupNode AndAlso
                                                       x.PA = aParameterId AndAlso x.PANODE = aParameterNode AndAlso x.ME = aMethodId AndAlso x.MENODE = aMethodNode).
                OrderByDescending(Function(x) x.REANALYSIS).ToList().
                Select(Function(x) New MethodHeaderDTO With {
                    .SampleId = x.SC, .ParameterGroup = x.PG, .ParameterGroupNode = x.PGNODE, .Parameter = x.PA, .ParameterNode = x.PANODE,
                    .ID = x.ME, .MethodNode = x.MENODE, .Reanalysis = x.REANALYSIS, .Description = x.DESCRIPTION,
                    .ValueF = x.VALUE_F, .ValueS = x.VALUE_S, .Unit = x.UNIT, .Format = x.FORMAT,
                    .ExecutionStartDate = x.EXEC_START_DATE, .ExecutionEndDate = x.EXEC_END_DATE, .Executor = x.EXECUTOR}).ToList()
        End Function

        ''' <summary>
        ''' A worklist of sample methods: the task filters, the scanned methods and the filter
        ''' expression select the rows, aSkip and aTake the page.
        ''' </summary>
        Public Function GetSampleMethodsHeaders(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aSkip As Integer, aTake As Integer, aScannedElements As List(Of MethodHeaderDTO), Optional innerColumns As List(Of String) = Nothing, Optional aFilterExpression As String = Nothing) As ODataWrapper(Of MethodFullDTO) Implements ISampleParameterMethods.GetSampleMethodsHeaders
            ' The task filters and the optional free filter expression are combined into one
            ' expression object for the query helper.
            Dim lTaskFilterExpression = New Task.Expression.Expression(aTaskFilters, aFilterExpression)
            ' The scanning expression further narrows the rows to the scanned methods, and is
            ' Nothing when no method was scanned.
            Dim lHeaders = DynamicQueryHelper.GetHeaders(Of RndvScMe, MethodFullDTO)(lTaskFilterExpression, CustomMapper.RndvScMe_FullDto, aOrderBy, aSkip, aTake, GetScanningExpression(aScannedElements), False, Nothing)
            For Each lMethod In lHeaders.value
                ' One attribute lookup per row of the page, limited to the columns named in
                ' innerColumns.
                lMethod.Attributes = Attributes.GetAllFromLayout(lMethod.SampleId, lMethod.ParameterGroup, lMethod.ParameterGroupNode, lMethod.Parameter, lMethod.ParameterNode, lMethod.ID, lMethod.MethodNode, innerColumns)
            Next
            Return lHeaders
        End Function

        Public Function GetCount(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aScannedElements As List(Of MethodHeaderDTO), Optional aFilterExpression As String = Nothing) As Integer Implements ISampleParameterMethods.GetCount
            ' Takes its scanning expression from the same helper as GetSampleMethodsHeaders, so a
            ' count is narrowed to the scanned methods in the same way as a page.
            Return DynamicQueryHelper.GetCount(Of RndvScMe, MethodFullDTO)(aTaskFilters, CustomMapper.RndvScMe_FullDto, aOrderBy, GetScanningExpression(aScannedElements), aFilterExpression, Nothing)
        End Function

        ''' <summary>
        ''' Nothing when no method was scanned; else a row matches when all seven keys equal those of
        ''' one scanned method.
        ''' </summary>
        Private Shared Function GetScanningExpression(aScannedElements As List(Of MethodHeaderDTO)) As Expression(Of Func(Of RndvScMe, Boolean))
            ' A Nothing result, not an always-true lambda, is what the caller receives when
            ' nothing was scanned.
            If aScannedElements Is Nothing OrElse Not aScannedElements.Any() Then Return Nothing
            ' One parameter expression is shared by every comparison, so the finished lambda has a
            ' single parameter named x.
            Dim lParameter = Expression.Parameter(GetType(RndvScMe), "x")
            Dim lBody As Expression = Nothing
            For Each lScanned In aScannedElements
                ' The first item of each pair must match a property name of RndvScMe exactly,
                ' because Expression.Property looks the property up by that name.
                Dim lKeys = {("SC", lScanned.SampleId), ("PG", lScanned.ParameterGroup), ("PGNODE", lScanned.ParameterGroupNode), ("PA", lScanned.Parameter),
                             ("PANODE", lScanned.ParameterNode), ("ME", lScanned.ID), ("MENODE", lScanned.MethodNode)}
                Dim lMatch As Expression = Nothing
                For Each lKey In lKeys
                    ' Each pair becomes x.KEY = constant, chained with AndAlso, so one scanned
                    ' method matches only a row with all seven keys equal.
                    Dim lEquals = Expression.Equal(Expression.Property(lParameter, lKey.Item1), Expression.Constant(CDec(lKey.Item2)))
                    lMatch = If(lMatch Is Nothing, lEquals, Expression.AndAlso(lMatch, lEquals))
                Next
                ' The per-method matches are joined with OrElse: two scanned methods give (seven
                ' keys of the first) OrElse (seven keys of the second).
                lBody = If(lBody Is Nothing, lMatch, Expression.OrElse(lBody, lMatch))
            Next
            Return Expression.Lambda(Of Func(Of RndvScMe, Boolean))(lBody, lParameter)
        End Function

#End Region

#Region "Creating"

        ''' <summary>
        ''' A new method stub: no result, not executed, assigned now by the session user.
        ''' </summary>
        Friend Function GetInitialisedMethodStub() As MethodStub
            ' NodeNumber 0 is what GetNewlyAddedInstances treats as a new method that gets a fresh
            ' entity; ValueS starts as an empty string, not Nothing.
            Return New MethodStub With {
                .ValueF = Nothing,
                .ValueS = String.Empty,
                .ExecutionStartDate = Nothing,
                .ExecutionEndDate = Nothing,
                .Executor = Nothing,
                .PlannedExecutor = Nothing,
                .ManuallyEntered = NullableBool.False,
                .ManuallyAdded = NullableBool.False,
                .AssignDate = TimeZone.ClientTimeZoneNow,
                .AssignedBy = Session.User.UserId,
                .Reanalysis = 0,
                .MethodClass = String.Empty,
                .NodeNumber = 0}
        End Function

        ''' <summary>
        ''' A stub of method definition aMethodDefinition (its active version) for the parameter
        ''' aParameter, keyed like the parameter; the link's unit, format and accuracy win over those of
        ''' the definition.
        ''' </summary>
        Private Function CreateMethodStub(aParameter As ParameterStubBase, aParameterId As Decimal?, aParameterNode As Decimal?, aLink As RndvPrMt, aMethodDefinition As Decimal, aMethodDefinitionVersion As Decimal, aModifyFlag As ModifyFlag) As MethodStub
            ' The stub ends up with this resolved version, which can differ from the version asked
            ' for.
            Dim lVersion = VersionValidator.GetActiveVersion(Of RndvMt)(aMethodDefinition, aMethodDefinitionVersion)
            Dim lDefinition = Session.Context.RndvMt.FindFast(Session.Context, aMethodDefinition, lVersion)
            ' The message shows the requested version, not the resolved one.
            If lDefinition Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("MethodDescNotFound"), aMethodDefinition, aMethodDefinitionVersion))
            End If
            Dim lStub = GetInitialisedMethodStub()
            ' The keys are assigned after the map, so they hold the parameter's values whatever
            ' the map copied from the definition.
            CustomMapper.Map(lDefinition, lStub)
            lStub.SampleId = aParameter.SampleId
            lStub.ParameterGroup = aParameter.ParameterGroup
            lStub.ParameterGroupNode = aParameter.ParameterGroupNode
            lStub.Parameter = aParameterId
            lStub.ParameterNode = aParameterNode
            ' Method and MethodDefinition take the same id, since a sample method's ME is the id
            ' of its definition.
            lStub.Method = aMethodDefinition
            lStub.MethodDefinition = aMethodDefinition
            lStub.MethodDefinitionVersion = lVersion
            lStub.ModifyFlag = aModifyFlag
            ' Without a link, as in SetMethodsForAssignment, sequence, unit, format, accuracy and
            ' allow-add stay as the definition gave them.
            If aLink IsNot Nothing Then
                lStub.Sequence = aLink.SEQ
                ' An empty or Nothing unit or format on the link keeps the definition's value; a
                ' non-empty one replaces it.
                lStub.Unit = If(String.IsNullOrEmpty(aLink.UNIT), lStub.Unit, aLink.UNIT)
                lStub.Format = If(String.IsNullOrEmpty(aLink.FORMAT), lStub.Format, aLink.FORMAT)
                ' Accuracy and AllowAdd are taken from the link even when it holds Nothing, unlike
                ' unit and format.
                lStub.Accuracy = aLink.ACCURACY
                lStub.AllowAdd = aLink.ALLOW_ADD
            End If
            Return lStub
        End Function

        ''' <summary>
        ''' The methods of a new parameter: one stub per measurement of each method link of its
        ''' definition (in link order) whose assignment frequency, evaluated in the context handed in
        ''' by SetContextResolver, says it is due.
        ''' </summary>
        Friend Function InitParameterDetails(aParameter As ParameterStub, aModifyFlag As ModifyFlag) As ICollection(Of MethodStub)
            Dim lResult As New List(Of MethodStub)
            ' Both the definition id and its version are read with .Value, so the parameter stub
            ' must have them; links are processed in SEQ order.
            Dim lLinks = Session.Context.RndvPrMt.Where(Function(x) x.PR = aParameter.ParameterDefinition.Value AndAlso x.VERSION = aParameter.ParameterDefinitionVersion.Value).
                OrderBy(Function(x) x.SEQ).ToList()
            For Each lLink In lLinks
                ' A link whose assignment frequency says it is not due adds no method at all.
                If Not AssignmentFrequency.GetAssignmentResult(lLink, ObjectType.Sample, aParameter.ReferenceDate, GetContextResolver(), True) Then
                    Continue For
                End If
                ' A measurement count of 0 or less still gives one stub, and 3 gives three; all of
                ' them share NodeNumber 0 at this point.
                For lMeasurement = 1 To Math.Max(1, CInt(lLink.NR_MEASUR))
                    Dim lStub = CreateMethodStub(aParameter, aParameter.Parameter, aParameter.ParameterNode, lLink, lLink.MT, lLink.MT_VERSION, aModifyFlag)
                    lResult.Add(lStub)
                Next
            Next
            Return lResult
        End Function

        ''' <summary>
        ''' The base class calls this hook to create a parameter's methods; it passes the parameter
        ''' stub and flag straight on.
        ''' </summary>
        Friend Overrides Function InitializeDetails(aInitializer As ParameterStub, aModifyFlag As ModifyFlag, Optional aContext As List(Of ContextKeyDTO) = Nothing) As ICollection(Of MethodStub)
            Return InitParameterDetails(aInitializer, aModifyFlag)
        End Function

        ''' <summary>
        ''' aCount stubs of one method definition for the parameter definition aParameterDefinition
        ''' (e.g. the method a method cell output saves its result into); the link of the definition
        ''' gives sequence, unit and format when there is one.
        ''' </summary>
        Friend Function InitMethod(aMethodDefinition As Decimal?, aMethodDefinitionVersion As Decimal?, aMethodNode As Decimal?, aParameterDefinition As Decimal?, aParameterDefinitionVersion As Decimal,
                                   aCount As Decimal?, aModifyFlag As ModifyFlag, aParameterShortDescription As String, aMethodCellOutput As MethodCellOutputStub) As IEnumerable(Of MethodStub)
            ' The first link of this method by SEQ; with no link between the definitions the stub
            ' keeps the definition's own values.
            Dim lLink = Session.Context.RndvPrMt.Where(Function(x) x.PR = aParameterDefinition.Value AndAlso x.VERSION = aParameterDefinitionVersion AndAlso x.MT = aMethodDefinition.Value).
                OrderBy(Function(x) x.SEQ).FirstOrDefault()
            ' The keys come from the output's save target, and SampleId is read with .Value, so
            ' the output must carry a sample.
            Dim lParameter As New ParameterStubBase With {
                .SampleId = aMethodCellOutput.SampleId.Value,
                .ParameterGroup = aMethodCellOutput.SaveParameterGroup,
                .ParameterGroupNode = aMethodCellOutput.SaveParameterGroupNode,
                .ShortDescription = aParameterShortDescription}
            Dim lResult As New List(Of MethodStub)
            ' A Nothing count gives one stub, 2 gives two, and 0 gives none, since the loop from 1
            ' to 0 does not run.
            For lI = 1 To CInt(If(aCount, 1D))
                Dim lStub = CreateMethodStub(lParameter, aMethodCellOutput.SaveParameter, aMethodCellOutput.SaveParameterNode, lLink, aMethodDefinition.Value, If(aMethodDefinitionVersion, 0D), aModifyFlag)
                ' Every stub of this call gets the same node, or 0 when none is given.
                lStub.NodeNumber = If(aMethodNode, 0D)
                lResult.Add(lStub)
            Next
            Return lResult
        End Function

        ''' <summary>
        ''' The methods chosen in the assignment dialog for a parameter: those of the mixed parameter
        ''' when it lists any (in position order), else those of the definition.
        ''' </summary>
        Friend Sub SetMethodsForAssignment(aMixedParameter As MixedParameterDTO, aParameterStub As ParameterStub)
            ' Nothing or an empty list falls back to the definition's links, filtered by
            ' assignment frequency.
            If aMixedParameter.Methods Is Nothing OrElse Not aMixedParameter.Methods.Any() Then
                aParameterStub.Methods = InitParameterDetails(aParameterStub, aParameterStub.ModifyFlag)
                Return
            End If
            Dim lMethods As New List(Of MethodStub)
            For Each lMixedMethod In aMixedParameter.Methods.OrderBy(Function(x) x.Position)
                ' No link is passed, so sequence and the link's unit, format, accuracy and
                ' allow-add are not applied, and each stub is an insert whatever the parameter's
                ' flag is.
                Dim lStub = CreateMethodStub(aParameterStub, aParameterStub.Parameter, aParameterStub.ParameterNode, Nothing, lMixedMethod.MethodDefinition, lMixedMethod.MethodDefinitionVersion, ModifyFlag.Insert)
                ' Mapped after creation so the values chosen in the dialog win over those of the
                ' definition.
                CustomMapper.Map(lMixedMethod, lStub)
                lStub.ManuallyAdded = NullableBool.True
                lMethods.Add(lStub)
            Next
            aParameterStub.Methods = lMethods
        End Sub

        ''' <summary>
        ''' A method of a test plan (a method definition of a parameter definition, 011's
        ''' AssignObjectEventHandler) as a new stub under the sample's parameter: the item's nodes, else
        ''' those of the parameter stub of aParameters it belongs to, else the parameter last added. Added
        ''' by hand when the item is, unless its parameter's state comes from the project.
        ''' </summary>
        Public Function MapTestPlanItemToStub(aRndvSc As SampleSequenceRecord, aTestPlanItem As ITestPlanItem, aParameterState As ThreeState, aUserId As Decimal?, aParameters As List(Of ParameterStub)) As MethodStub
            ' Both ids are read with .Value, so the item must carry them; the parameter group id
            ' is the profile id, as the group stubs of test plan items are keyed.
            Dim lPp = aTestPlanItem.ParameterProfileId.Value, lPr = aTestPlanItem.ParameterDefinitionId.Value
            ' The last stub of the list for this parameter definition; a Nothing or non-matching
            ' list leaves both nodes to the item alone.
            Dim lParameterStub = aParameters?.LastOrDefault(Function(x) x.Parameter = lPr)
            ' The item's node when it has one, else that of the matching stub, else Nothing.
            Dim lGroupNode = If(aTestPlanItem.ParameterGroupNode, lParameterStub?.ParameterGroupNode)
            Dim lNode = If(aTestPlanItem.ParameterNode, lParameterStub?.ParameterNode)
            ' A node that is still Nothing matches any node.
            Dim lMatches As Func(Of RndvScPa, Boolean) = Function(x) x.SC = aRndvSc.SC AndAlso x.PG = lPp AndAlso x.PA = lPr AndAlso
                (Not lGroupNode.HasValue OrElse x.PGNODE = lGroupNode.Value) AndAlso (Not lNode.HasValue OrElse x.PANODE = lNode.Value)
            ' Local holds the parameters the context already tracks, including those added but not
            ' saved, so one created earlier in the same unit of work is found; stored rows are
            ' narrowed by three keys in the query and by node in memory, and the highest nodes
            ' win, so among (1,1), (1,2) and (2,1) the result is (2,1).
            Dim lParameter = Session.Context.RndvScPa.Local.Where(lMatches).Concat(Session.Context.RndvScPa.Where(Function(x) x.SC = aRndvSc.SC AndAlso x.PG = lPp AndAlso x.PA = lPr).AsEnumerable().Where(lMatches)).
                OrderByDescending(Function(x) x.PGNODE).ThenByDescending(Function(x) x.PANODE).FirstOrDefault()
            If lParameter Is Nothing Then Throw New BusinessException(GetTranslatedException("ParameterNotFound"))
            ' Looked up with the found parameter's own definition version; with no sequence on the
            ' item, SEQ is compared with itself and the condition does not narrow the links.
            Dim lLink = Session.Context.RndvPrMt.Where(Function(x) x.PR = lPr AndAlso x.VERSION = lParameter.PR_VERSION AndAlso x.MT = aTestPlanItem.MethodDefinitionId.Value AndAlso
                                                          x.SEQ = If(aTestPlanItem.MethodDefinitionSeq, x.SEQ)).FirstOrDefault()
            ' The item's version is the requested one; CreateMethodStub resolves it to the active
            ' version.
            Dim lStub = CreateMethodStub(New ParameterStubBase With {.SampleId = aRndvSc.SC, .ParameterGroup = lParameter.PG, .ParameterGroupNode = lParameter.PGNODE},
                                         lParameter.PA, lParameter.PANODE, lLink, aTestPlanItem.MethodDefinitionId.Value, aTestPlanItem.Version, ModifyFlag.Insert)
            lStub.AssignedBy = If(aUserId.HasValue, aUserId, lStub.AssignedBy)
            ' An item marked Yes under a parameter whose state is FromProject gives False; marked
            ' Yes under any other state gives True; any other item state gives False.
            lStub.ManuallyAdded = If(aParameterState <> ThreeState.FromProject AndAlso aTestPlanItem.AssignmentState = ThreeState.Yes, NullableBool.True, NullableBool.False)
            ' AndAlso stops early, so a SampleParameters object is built and IsParentModifiable
            ' called only when the parameter's ALLOW_MODIFY is Yes.
            lStub.ParentModifyable = lParameter.ALLOW_MODIFY = AllowModify.Yes AndAlso New SampleParameters(Session).IsParentModifiable(lParameter)
            Return lStub
        End Function

        Public Sub CreateMethodDetails(aMethodFullDTO As MethodFullDTO) Implements ISampleParameterMethods.CreateMethodDetails
            MethodCells.CreateMethodCells(aMethodFullDTO)
        End Sub

        ''' <summary>
        ''' The methods of one parameter of the source sample, added under the same keys to the
        ''' destination sample (without results).
        ''' </summary>
        Friend Function CopyMethods(aParameterGroup As Decimal, aParameterGroupNode As Decimal, aParameter As Decimal, aParameterNode As Decimal, aSourceSampleId As Decimal, aDestinationSampleId As Decimal) As IEnumerable(Of MethodFullDTO)
            Dim lStubs As New List(Of MethodStub)
            ' The source rows are loaded with ToList before the loop, and each is mapped onto a
            ' freshly initialised stub.
            For Each lSource In QueryMethods(aSourceSampleId, aParameterGroup, aParameterGroupNode, aParameter, aParameterNode).ToList()
                Dim lStub = GetInitialisedMethodStub()
                CustomMapper.Map(lSource, lStub)
                lStub.SampleId = aDestinationSampleId
                ' Result, execution and reanalysis fields are reset after the map, so none of the
                ' source's run carries over to the destination.
                lStub.ValueF = Nothing
                lStub.ValueS = String.Empty
                lStub.ExecutionStartDate = Nothing
                lStub.ExecutionEndDate = Nothing
                lStub.Executor = Nothing
                lStub.Reanalysis = 0
                lStub.AssignDate = TimeZone.ClientTimeZoneNow
                lStub.AssignedBy = Session.User.UserId
                lStub.ModifyFlag = ModifyFlag.Insert
                lStubs.Add(lStub)
            Next
            ' All copies are passed to the base CreateDetails as one batch.
            Return CreateDetails(lStubs)
        End Function

#End Region

#Region "Saving"

        Friend Sub Update(aNewMethods As List(Of MethodFullDTO), aOldMethods As List(Of MethodFullDTO)) Implements ISampleParameterMethods.Update
            Dim lStubs As New List(Of MethodStub)
            For Each lNew In aNewMethods
                ' Old and new methods are paired by ID and MethodNode; a new method without a
                ' partner becomes an insert.
                Dim lOld = aOldMethods.FirstOrDefault(Function(x) x.ID = lNew.ID AndAlso x.MethodNode = lNew.MethodNode)
                ' An unchanged method, by the MethodHeaderDTO comparer, is skipped and gets no
                ' stub.
                If lOld IsNot Nothing AndAlso Not CompareObjectsUtils.GetObjectComparer(GetType(MethodHeaderDTO)).Compare(lNew, lOld).Differences.Any() Then
                    Continue For
                End If
                Dim lStub = CustomMapper.Map(lNew, New MethodStub)
                lStub.ModifyFlag = If(lOld Is Nothing, ModifyFlag.Insert, ModifyFlag.Update)
                lStubs.Add(lStub)
            Next
            ' All changed methods are saved in one call; any unsaved item raises an
            ' AggregateException of their business exceptions, and cell documents are then not
            ' touched.
            Dim lResult = Save(lStubs)
            If lResult.UnsavedItems.Any() Then
                Throw New AggregateException(lResult.UnsavedItems.Select(Function(x) x.ErrorContainer.BusinessException).ToList())
            End If
            ' Cell documents are handled only after the save succeeded; methods without a cell
            ' list are passed over.
            For Each lNew In aNewMethods.Where(Function(x) x.MethodCells IsNot Nothing)
                Dim lOld = aOldMethods.FirstOrDefault(Function(x) x.ID = lNew.ID AndAlso x.MethodNode = lNew.MethodNode)
                For Each lCell In lNew.MethodCells
                    ' The old cell is paired by Cell and CellNode; a method with no old partner or
                    ' no old cells gives Nothing as the old cell.
                    Dim lOldCell = If(lOld?.MethodCells, Enumerable.Empty(Of MethodCellHeaderDTO)).FirstOrDefault(Function(x) x.Cell = lCell.Cell AndAlso x.CellNode = lCell.CellNode)
                    MethodCells.UpdateMethodCellDocuments(lCell, lOldCell)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Saves a method's result; a method that was already executed is reanalysed first, so the
        ''' earlier result is kept as a reanalysis.
        ''' </summary>
        Friend Sub SaveMethodResult(aMethodStub As MethodStub)
            ' A manually entered result cannot be overwritten this way.
            If aMethodStub.ManuallyEntered = NullableBool.True Then
                Throw New BusinessException(BusinessError.ManuallyEntered)
            End If
            ' A method that already ended is reanalysed first; the new reanalysis number is copied
            ' to the stub so that ToEntity writes it instead of the old one.
            If aMethodStub.ExecutionEndDate IsNot Nothing Then
                Dim lMethod = CustomMapper.Map(aMethodStub, New MethodFullDTO)
                aMethodStub.Reanalysis = ReanalyseMethod(lMethod).Reanalysis
            End If
            ' The end time is set to now and the entity written through UpdateEntity directly, not
            ' through Save.
            aMethodStub.ExecutionEndDate = TimeZone.ClientTimeZoneNow
            UpdateEntity(aMethodStub)
        End Sub

        Public Sub Cancel(aMethod As MethodFullDTO) Implements ISampleParameterMethods.Cancel
            ' One timestamp is used for both arguments, so both recorded times are identical.
            Dim lNow = TimeZone.ClientTimeZoneNow()
            Call New StatusModifier(Session).Cancel(aMethod, lNow, lNow)
        End Sub

        Public Sub CompleteMethod(aMethod As MethodFullDTO) Implements ISampleParameterMethods.CompleteMethod
            ' The cell check comes first, and its own exception is rethrown as it is.
            Dim lCompleted = MethodCells.CheckAllCellCompleted(aMethod)
            If lCompleted.ErrorException IsNot Nothing Then Throw lCompleted.ErrorException
            If Not lCompleted.MethodIsCompleted Then
                Throw New BusinessException(GetTranslatedException("MethodNotCompleted"))
            End If
            ' The stub is marked completed, ended now and executed by the session user, then saved
            ' as an update through Save.
            Dim lStub = CustomMapper.Map(aMethod, New MethodStub)
            lStub.Completed = True
            lStub.ExecutionEndDate = TimeZone.ClientTimeZoneNow
            lStub.Executor = Session.User.UserId
            lStub.ModifyFlag = ModifyFlag.Update
            Dim lResult = Save(New List(Of MethodStub) From {lStub})
            If lResult.UnsavedItems.Any() Then
                Throw New AggregateException(lResult.UnsavedItems.Select(Function(x) x.ErrorContainer.BusinessException).ToList())
            End If
        End Sub

        Public Function ReanalysisAllowed(aMethod As MethodHeaderDTO) As Boolean Implements ISampleParameterMethods.ReanalysisAllowed
            ' Started with AllowModify Yes gives True; never started, or AllowModify No, gives
            ' False.
            Return aMethod.ExecutionStartDate.HasValue AndAlso aMethod.AllowModify <> AllowModify.No
        End Function

        ''' <summary>
        ''' Keeps the current run of the method and its cells as a reanalysis (RndvRScMe,
        ''' RndvRScMeCell), raises its reanalysis number and clears the result, so the method can be
        ''' executed again. A method that was never started is returned unchanged.
        ''' </summary>
        Public Function ReanalyseMethod(aMethodHeaderDTO As MethodFullDTO) As MethodFullDTO Implements ISampleParameterMethods.ReanalyseMethod
            Dim lMe = FindMethod(aMethodHeaderDTO.SampleId, aMethodHeaderDTO.ParameterGroup, aMethodHeaderDTO.ParameterGroupNode, aMethodHeaderDTO.Parameter, aMethodHeaderDTO.ParameterNode, aMethodHeaderDTO.ID, aMethodHeaderDTO.MethodNode)
            If lMe Is Nothing Then
                Throw New BusinessException(GetTranslatedException("MethodNotFound"))
            End If
            If Not lMe.EXEC_START_DATE.HasValue Then
                Log.InfoFormat("Method '{0}' has no execution start date, reanalysis will not happen!", aMethodHeaderDTO.ShortDescription)
                Return aMethodHeaderDTO
            End If
            ' A Nothing counter counts as 0, so Nothing becomes 1 and 2 becomes 3.
            Dim lReanalysis = If(lMe.REANALYSIS, 0) + 1
            ' The event is written before any column changes, recording both the old and the new
            ' number.
            InsertEvent(lMe, EventType.MethodReanalysis, New CustomKeyValuePair(Of String, Object)("OLD_REANALYSIS", lMe.REANALYSIS), New CustomKeyValuePair(Of String, Object)("NEW_REANALYSIS", lReanalysis))
            ' The history row is mapped from the entity before its columns are cleared below, so
            ' it keeps the old run and reanalysis number.
            Session.Context.RndvRScMe.AddFast(Session.Context, AutoMapper.Mapper.Map(Of RndvRScMe)(lMe))
            ' Each cell is copied to history first, then takes the new number and loses its
            ' values.
            For Each lCell In lMe.RndvScMeCell
                Session.Context.RndvRScMeCell.AddFast(Session.Context, AutoMapper.Mapper.Map(Of RndvRScMeCell)(lCell))
                lCell.REANALYSIS = lReanalysis
                lCell.VALUE_F = Nothing
                lCell.VALUE_S = Nothing
            Next
            ' The method becomes editable again so that it can be executed anew.
            lMe.ALLOW_MODIFY = AllowModify.Yes
            lMe.VALUE_F = Nothing
            lMe.VALUE_S = Nothing
            lMe.EXEC_START_DATE = Nothing
            lMe.EXEC_END_DATE = Nothing
            lMe.EXECUTOR = Nothing
            lMe.MANUALLY_ENTERED = NullableBool.False
            lMe.REANALYSIS = lReanalysis
            ' The caller's DTO is refreshed from the changed entity and the same instance
            ' returned; nothing is saved to the database here.
            CustomMapper.Map(lMe, aMethodHeaderDTO)
            Return aMethodHeaderDTO
        End Function

        ''' <summary>
        ''' A comment is required on a changed method whose attributes ask for one (GMP licence only).
        ''' </summary>
        Friend Sub CheckCommentRequired(aMethods As List(Of MethodFullDTO), aParentId As Decimal?)
            ' Without the GMP licence no method is checked.
            If Not Session.Licenses.RnDSuiteGMP Then Return
            For Each lMethod In aMethods
                ' Any one attribute asking for a comment is enough, and a comment of only white
                ' space counts as missing; the first failing method stops the check.
                Dim lRequired = lMethod.Attributes IsNot Nothing AndAlso lMethod.Attributes.Any(Function(x) x.CommentRequired = NullableBool.True)
                If lRequired AndAlso String.IsNullOrWhiteSpace(lMethod.Comment) Then
                    Throw New BusinessException(String.Format(GetTranslatedException("CommentRequired"), lMethod.ShortDescription))
                End If
            Next
        End Sub

        Public Sub LogAuditForTrainigMode(aSampleId As Decimal, aParameterGroup As Decimal, aParameterGroupNode As Decimal, aParameter As Decimal, aParameterNode As Decimal, aMethodID As Decimal, aMethodNode As Decimal) Implements ISampleParameterMethods.LogAuditForTrainigMode
            Dim lMe = FindMethod(aSampleId, aParameterGroup, aParameterGroupNode, aParameter, aParameterNode, aMethodID, aMethodNode)
            ' A missing method writes no event and raises no error.
            If lMe IsNot Nothing Then
                InsertEvent(lMe, EventType.MethodUpdated, New CustomKeyValuePair(Of String, Object)("TRAINING_MODE", True))
            End If
        End Sub

        Public Function GetAssignmentResult(aSampleId As Decimal, aMethod As ITestPlanItem, aEntity As IHasAssignmentFrequency, aReferenceDate As DateTimeOffset?) As Boolean Implements ISampleParameterMethods.GetAssignmentResult
            ' Evaluated for ObjectType.Sample with the same context resolver and flag that
            ' InitParameterDetails uses.
            Return AssignmentFrequency.GetAssignmentResult(aEntity, ObjectType.Sample, aReferenceDate, GetContextResolver(), True)
        End Function

#End Region

#Region "SavableBusinessObject"

        ''' <summary>
        ''' Every column is overwritten from the stub, Nothing values included; the six key fields
        ''' read with .Value must be set, and MENODE comes from NodeNumber.
        ''' </summary>
        Private Function ToEntity(aStub As MethodStub, aEntity As RndvScMe) As RndvScMe
            aEntity.SC = aStub.SampleId.Value
            aEntity.PG = aStub.ParameterGroup.Value
            aEntity.PGNODE = aStub.ParameterGroupNode.Value
            aEntity.PA = aStub.Parameter.Value
            aEntity.PANODE = aStub.ParameterNode.Value
            aEntity.ME = aStub.Method.Value
            aEntity.MENODE = aStub.NodeNumber
            aEntity.MT_VERSION = aStub.MethodDefinitionVersion
            aEntity.SHORT_DESC = aStub.ShortDescription
            aEntity.DESCRIPTION = aStub.Description
            aEntity.VALUE_F = aStub.ValueF
            aEntity.VALUE_S = aStub.ValueS
            aEntity.UNIT = aStub.Unit
            aEntity.FORMAT = aStub.Format
            aEntity.ACCURACY = aStub.Accuracy
            aEntity.EXEC_START_DATE = aStub.ExecutionStartDate
            aEntity.EXEC_END_DATE = aStub.ExecutionEndDate
            aEntity.EXECUTOR = aStub.Executor
            aEntity.PLANNED_EXECUTOR = aStub.PlannedExecutor
            aEntity.EQ = aStub.Equipment
            aEntity.EQ_VERSION = aStub.EquipmentVersion
            aEntity.ASSIGN_DATE = aStub.AssignDate
            aEntity.ASSIGNED_BY = aStub.AssignedBy
            ' A Nothing delay is stored as 0.
            aEntity.DELAY = If(aStub.Delay, 0D)
            aEntity.DELAY_UNIT = aStub.DelayUnit
            aEntity.REANALYSIS = aStub.Reanalysis
            aEntity.MANUALLY_ENTERED = aStub.ManuallyEntered
            aEntity.MANUALLY_ADDED = aStub.ManuallyAdded
            aEntity.ALLOW_ADD = aStub.AllowAdd
            aEntity.CALIBRATION = aStub.Calibration
            aEntity.CONFIRM_COMPLETE = aStub.ConfirmComplete
            aEntity.AUTORECALC = aStub.AutoRecalculate
            aEntity.ME_RESULT_EDITABLE = aStub.MethodResultEditable
            aEntity.LOG_HS = aStub.LogHistory
            aEntity.LC = aStub.LifeCycle
            aEntity.LC_VERSION = aStub.LifeCycleVersion
            aEntity.SS = aStub.Status
            aEntity.ALLOW_MODIFY = aStub.AllowModify
            aEntity.ACTIVE = aStub.Active
            aEntity.ME_CLASS = aStub.MethodClass
            aEntity.SOP = aStub.Sop
            aEntity.SOP_VERSION = aStub.SopVersion
            aEntity.PLAUS_LOW = aStub.PlausLow
            aEntity.PLAUS_HIGH = aStub.PlausHigh
            aEntity.WINSIZE_X = aStub.WinSizeX
            aEntity.WINSIZE_Y = aStub.WinSizeY
            Return aEntity
        End Function

        ''' <summary>
        ''' The entity is added, the creation event written and StubSaved raised with the seven keys
        ''' in key order, before the DTO is mapped from the entity.
        ''' </summary>
        Protected Overrides Function AddEntity(aStubToAdd As MethodStub) As MethodFullDTO
            Dim lEntity = ToEntity(aStubToAdd, New RndvScMe)
            Session.Context.RndvScMe.AddFast(Session.Context, lEntity)
            InsertEvent(lEntity, EventType.MethodCreated)
            RaiseStubSaved({lEntity.SC, lEntity.PG, lEntity.PGNODE, lEntity.PA, lEntity.PANODE, lEntity.ME, lEntity.MENODE}, aStubToAdd.ModifyFlag, GetType(RndvScMe))
            Return CustomMapper.Map(lEntity, New MethodFullDTO)
        End Function

        Protected Overrides Function UpdateEntity(aStubToUpdate As MethodStub) As MethodFullDTO
            ' NodeNumber serves as the method node when looking the row up.
            Dim lEntity = FindMethod(aStubToUpdate.SampleId, aStubToUpdate.ParameterGroup, aStubToUpdate.ParameterGroupNode, aStubToUpdate.Parameter, aStubToUpdate.ParameterNode, aStubToUpdate.Method, aStubToUpdate.NodeNumber)
            If lEntity Is Nothing Then
                Throw New BusinessException(GetTranslatedException("MethodNotFound"))
            End If
            ToEntity(aStubToUpdate, lEntity)
            InsertEvent(lEntity, EventType.MethodUpdated)
            RaiseStubSaved({lEntity.SC, lEntity.PG, lEntity.PGNODE, lEntity.PA, lEntity.PANODE, lEntity.ME, lEntity.MENODE}, aStubToUpdate.ModifyFlag, GetType(RndvScMe))
            Return CustomMapper.Map(lEntity, New MethodFullDTO)
        End Function

        ''' <summary>
        ''' Loads all headers of the parameter and picks the one with the stub's method id and node;
        ''' Nothing when none matches.
        ''' </summary>
        Protected Overrides Function GetEntity(aStubToGet As MethodStub) As MethodFullDTO
            Return GetHeaders(aStubToGet.SampleId, aStubToGet.ParameterGroup, aStubToGet.ParameterGroupNode, aStubToGet.Parameter, aStubToGet.ParameterNode).
                FirstOrDefault(Function(x) x.ID = aStubToGet.Method AndAlso x.MethodNode = aStubToGet.NodeNumber)
        End Function

        Protected Overrides Sub InitAndSaveAttributes(aStubToSave As MethodStub, aResult As MethodFullDTO)
            ' The attributes come from the method definition and from its link to the parameter
            ' definition, when the method has one.
            Dim lMethod = FindMethod(aStubToSave.SampleId, aStubToSave.ParameterGroup, aStubToSave.ParameterGroupNode, aStubToSave.Parameter, aStubToSave.ParameterNode, aStubToSave.Method, aStubToSave.NodeNumber)
            ' The parameter row is needed to find its definition version; the link is then matched
            ' on definition, version, method and the stub's sequence.
            Dim lDefinition = Session.Context.RndvMt.FindFast(Session.Context, aStubToSave.MethodDefinition, aStubToSave.MethodDefinitionVersion)
            Dim lParameter = Session.Context.RndvScPa.FindFast(Session.Context, aStubToSave.SampleId, aStubToSave.ParameterGroup, aStubToSave.ParameterGroupNode, aStubToSave.Parameter, aStubToSave.ParameterNode)
            Dim lLink = If(lParameter Is Nothing, Nothing, Session.Context.RndvPrMt.FirstOrDefault(Function(x) x.PR = lParameter.PA AndAlso x.VERSION = lParameter.PR_VERSION AndAlso x.MT = aStubToSave.MethodDefinition AndAlso x.SEQ = aStubToSave.Sequence))
            aResult.Attributes = Attributes.PopulateAttributesFor(lMethod, lDefinition, lLink)
        End Sub

        ''' <summary>
        ''' The cells of a new method are created with it unless its definition turns that off.
        ''' </summary>
        Protected Overrides Sub CreateChildDetails(aStub As MethodStub, aResult As MethodFullDTO)
            ' Both True and Nothing create the cells; only an explicit False skips them.
            If aStub.AutoCreateCells <> NullableBool.False Then
                aResult.MethodCells = MethodCells.CreateMethodCells(aResult).ToList()
            End If
        End Sub

        Protected Overrides Function GetEventDetails(aStub As MethodStub) As String
            ' For example sc=5#pgnode=1#panode=2#me=7#menode=1; the parameter group and parameter
            ' ids are not part of it.
            Return String.Format(Constants.CustomConstants.Culture, "sc={0}#pgnode={1}#panode={2}#me={3}#menode={4}", aStub.SampleId, aStub.ParameterGroupNode, aStub.ParameterNode, aStub.Method, aStub.NodeNumber)
        End Function

        Protected Overrides Sub CheckVersion(aStubToCheck As MethodStub)
            ' Updates keep their version; any other flag resolves the definition version to the
            ' active one, a Nothing version being passed as 0.
            If aStubToCheck.ModifyFlag <> ModifyFlag.Update AndAlso aStubToCheck.MethodDefinition.HasValue Then
                aStubToCheck.MethodDefinitionVersion = VersionValidator.GetActiveVersion(Of RndvMt)(aStubToCheck.MethodDefinition.Value, If(aStubToCheck.MethodDefinitionVersion, 0D))
            End If
        End Sub

        Protected Overrides Function GetAuthorization(aStubToAuthorize As MethodStub, Optional ByVal aGetFromParent As Boolean = False) As Authorization.ObjectAuthorization
            Return Session.Authorizer.GetMethodAuthorization(aStubToAuthorize, aGetFromParent)
        End Function

        ''' <summary>
        ''' A result outside the plausibility range is refused.
        ''' </summary>
        Protected Overrides Sub ValidateValues(aStubToValidate As MethodStub)
            Dim lValue = aStubToValidate.ValueF
            ' Both bounds are inclusive and a missing bound is not checked: with low 1 and high
            ' 10, 0.5 is refused and 10 accepted; a Nothing value always passes.
            If lValue.HasValue AndAlso ((aStubToValidate.PlausLow.HasValue AndAlso lValue < aStubToValidate.PlausLow) OrElse (aStubToValidate.PlausHigh.HasValue AndAlso lValue > aStubToValidate.PlausHigh)) Then
                Throw New BusinessException(String.Format(GetTranslatedException("ValueOutOfPlausibilityRange"), aStubToValidate.ShortDescription))
            End If
        End Sub

        ''' <summary>
        ''' A stub with node 0 is paired with a fresh entity; one with a node is included only while
        ''' its entity is still in the Added state, so stored methods are left out.
        ''' </summary>
        Protected Overrides Function GetNewlyAddedInstances(aStubs As IEnumerable(Of MethodStub)) As List(Of StubEntityPair(Of IHasNodeNumber))
            Dim lResult = New List(Of StubEntityPair(Of IHasNodeNumber))
            For Each lStub In aStubs
                If lStub.NodeNumber = 0 Then
                    lResult.Add(New StubEntityPair(Of IHasNodeNumber) With {.Stub = lStub, .Entity = New RndvScMe})
                Else
                    ' Find looks in the context's tracked entities before querying the database.
                    Dim lEntity = Session.Context.RndvScMe.Find(lStub.SampleId, lStub.ParameterGroup, lStub.ParameterGroupNode, lStub.Parameter, lStub.ParameterNode, lStub.Method, lStub.NodeNumber)
                    If lEntity IsNot Nothing AndAlso Session.Context.Entry(lEntity).State = Entity.EntityState.Added Then
                        lResult.Add(New StubEntityPair(Of IHasNodeNumber) With {.Stub = lStub, .Entity = lEntity})
                    End If
                End If
            Next
            Return lResult
        End Function

        ''' <summary>
        ''' The cells of a renumbered method, and the outputs and inputs that name it, follow it.
        ''' </summary>
        Protected Overrides Sub UpdateRelatedEntities(aEntity As IHasNodeNumber, aNewNodeNr As Decimal)
            ' Non-method entities are ignored.
            Dim lMethod = TryCast(aEntity, RndvScMe)
            If lMethod Is Nothing Then Return
            ' The method still carries its old MENODE here, so this must run before the method's
            ' own node is changed; only cells the context already tracks, matched on sample,
            ' method and node, are moved.
            For Each lCell In Session.Context.RndvScMeCell.Local.Where(Function(x) x.SC = lMethod.SC AndAlso x.ME = lMethod.ME AndAlso x.MENODE = lMethod.MENODE).ToList()
                lCell.MENODE = aNewNodeNr
            Next
            ' Outputs and inputs are matched on sample and node alone, and again only among those
            ' the context already tracks.
            For Each lOutput In Session.Context.RndvScMeCellOutput.Local.Where(Function(x) x.SC = lMethod.SC AndAlso x.SAVE_MENODE = lMethod.MENODE).ToList()
                lOutput.SAVE_MENODE = aNewNodeNr
            Next
            For Each lInput In Session.Context.RndvScMeCellInput.Local.Where(Function(x) x.SC = lMethod.SC AndAlso x.INPUT_MENODE = lMethod.MENODE).ToList()
                lInput.INPUT_MENODE = aNewNodeNr
            Next
        End Sub

#End Region

    End Class

End Namespace
