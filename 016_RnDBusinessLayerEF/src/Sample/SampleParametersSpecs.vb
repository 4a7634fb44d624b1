' Reads, copies and saves the three spec sets A, B and C kept for one sample parameter, each in
' its own entity set addressed by sample, parameter group, group node, parameter and parameter
' node. GetHeader merges the sets found for a parameter into one SpecSetDTO, driven by the cached
' "Limit Overlay" layout, whose rows pick a set letter and a field. MapInstances copies the nine
' limit columns of an entity into a DTO by reflection, using the name mapping and a per-type
' property cache. GetSpecHeaders returns one DTO per set, AddOrUpdate writes changed DTOs back,
' CopySpecs clones rows to another sample, and GetReanalysisValuesFromSpec fills reanalysis rows
' from the reanalysis spec views. The layout and the property lists are cached per instance, so
' repeated calls on one object reuse them.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Reflection
Imports System.Transactions
Imports KellermanSoftware.CompareNetObjects
Imports PostSharp.Aspects
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common.Enums
Imports RnD.Common.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Sample
    Public Class SampleParametersSpecs
        Inherits BusinessObject
        Implements ISampleParametersSpecs

#Region "Member Variables"

        ''' <summary>
        ''' Layout rows read through LimitOverlayLayout; Nothing until the first read, then kept for
        ''' the life of this instance.
        ''' </summary>
        Private mLimitOverlayLayout As List(Of RndvLyDetails) = Nothing
        ''' <summary>
        ''' For each entity type seen by MapInstances, the subset of its properties whose names are
        ''' keys of mMappingDictionary, so reflection over a type runs once.
        ''' </summary>
        Private mSpecTypePropertiesCache As New Dictionary(Of Type, IEnumerable(Of PropertyInfo))

        ''' <summary>
        ''' Maps entity column names to SpecSetDTO property names; MapInstances looks up each
        ''' filtered column here, so a column added to its filter needs an entry here too or the
        ''' lookup throws KeyNotFoundException.
        ''' </summary>
        Private mMappingDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String) From {
            {"LOW_LIMIT", "LowLimit"},
            {"HIGH_LIMIT", "HighLimit"},
            {"LOW_SPEC", "LowSpec"},
            {"HIGH_SPEC", "HighSpec"},
            {"TARGET", "Target"},
            {"LOW_DEV", "LowDeviation"},
            {"HIGH_DEV", "HighDeviation"},
            {"REL_LOW_DEV", "RelativeLowDeviation"},
            {"REL_HIGH_DEV", "RelativeHighDeviation"}
        }
#End Region

#Region "Constructor"

        ''' <summary>
        ''' Friend, so only code in this assembly creates it; the session passed to the base class
        ''' supplies the Context and Cache used throughout.
        ''' </summary>
        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region

#Region "Public Methods"

#Region "Get Methods"
        ''' <summary>
        ''' Template Changes
        ''' </summary>
        Friend Function GetHeader(ByVal aSampleCode As Decimal?, ByVal aParameterGroup As Decimal?, ByVal aParameterGroupNode As Decimal?, ByVal aParameter As Decimal?, ByVal aParameterNode As Decimal?, ByVal aFormat As String) As SpecSetDTO

            ' One key list serves all three entity types, since the three spec sets are addressed
            ' by the same five values.
            Dim lKeys As KeyValuePair(Of String, Object)() = {New KeyValuePair(Of String, Object)("SC", aSampleCode), New KeyValuePair(Of String, Object)("PG", aParameterGroup), New KeyValuePair(Of String, Object)("PGNODE", aParameterGroupNode),
                                             New KeyValuePair(Of String, Object)("PA", aParameter), New KeyValuePair(Of String, Object)("PANODE", aParameterNode)}

            Dim EntityKeyA As System.Data.Entity.Core.EntityKey = Common.ReflectionHelper.CreateEntityKey(GetType(RndvScPaSpa), lKeys)

            Dim EntityKeyB As System.Data.Entity.Core.EntityKey = Common.ReflectionHelper.CreateEntityKey(GetType(RndvScPaSpb), lKeys)

            Dim EntityKeyC As System.Data.Entity.Core.EntityKey = Common.ReflectionHelper.CreateEntityKey(GetType(RndvScPaSpc), lKeys)

            ' Holds only the sets actually found, paired with the letters "A", "B" and "C" that
            ' layout rows use to choose a set.
            Dim KeysObjectForCacheMapping As New List(Of KeyValuePair(Of String, Object))
            Dim KeysObjectForSpecLimits As New List(Of KeyValuePair(Of String, Object))

            Dim EntityA As Object = Nothing
            Dim EntityB As Object = Nothing
            Dim EntityC As Object = Nothing

            ' TryGetObjectByKey looks in the objects already loaded by the context and otherwise
            ' queries the store; a missing row leaves the variable Nothing instead of throwing.
            Session.Context.AsObjectContext.TryGetObjectByKey(EntityKeyA, EntityA)
            Session.Context.AsObjectContext.TryGetObjectByKey(EntityKeyB, EntityB)
            Session.Context.AsObjectContext.TryGetObjectByKey(EntityKeyC, EntityC)

            If EntityA IsNot Nothing Then
                KeysObjectForCacheMapping.Add(New KeyValuePair(Of String, Object)("A", EntityA))
            End If
            If EntityB IsNot Nothing Then
                KeysObjectForCacheMapping.Add(New KeyValuePair(Of String, Object)("B", EntityB))
            End If
            If EntityC IsNot Nothing Then
                KeysObjectForCacheMapping.Add(New KeyValuePair(Of String, Object)("C", EntityC))
            End If

            Dim lReturnData As New SpecSetDTO

            ' Without an A set the empty DTO is returned, even when B or C rows exist.
            If EntityA Is Nothing Then
                Return lReturnData
            End If

            ' Set A's raw limit values fill the result first; the layout loop below then
            ' overwrites only the fields named by layout rows.
            MapInstances(EntityA, lReturnData)
            ' Collects "Title-value#" pieces for each layout field filled; starting empty lets the
            ' final trim work.
            lReturnData.ParameterSpecificInfo = ""
            Dim lSpecFormattedValue As String
            ReflectionHelper.GetDtoMetaData(lReturnData)
            For Each limit In LimitOverlayLayout
                With limit
                    ' The last character of COL_ID picks the set, so a COL_ID ending in "b" gives
                    ' key "B" after ToUpper. DISP_TITLE with spaces removed must equal a
                    ' SpecSetDTO property name, for example "Low Limit" becomes "LowLimit".
                    Dim lColId = .COL_ID.Last
                    Dim lKey = lColId.ToString().ToUpper()
                    Dim strDispTitle = .DISP_TITLE.Replace(" ", "")
                    ' FirstOrDefault on a list of KeyValuePair yields a default pair whose Value
                    ' is Nothing, so layout rows for sets that were not found are skipped.
                    Dim lSpecValue = KeysObjectForCacheMapping.FirstOrDefault(Function(i) i.Key = lKey)
                    Dim lSpecInstance = lSpecValue.Value
                    If lSpecInstance IsNot Nothing Then
                        ReflectionHelper.GetEntityMetaData(lSpecInstance)
                        ' A scratch DTO per layout row: the chosen set's values are mapped into
                        ' it, read back by property name, formatted with aFormat and written onto
                        ' the result.
                        Dim lSpecDto As New SpecSetDTO
                        MapInstances(lSpecInstance, lSpecDto)
                        With lReturnData
                            ' Any exception inside this block, including the missing-property one
                            ' below, is caught, so that field keeps its earlier value and adds no
                            ' piece to ParameterSpecificInfo.
                            Try
                                lSpecFormattedValue = lSpecDto.GetValueByPropertyName(strDispTitle)
                                Dim lFormattedValue = ValueFormatter.FormatResult(Nothing, lSpecFormattedValue, aFormat)
                                ' The formatted decimal is turned into Double with the invariant
                                ' culture; when the formatter gives no decimal value the property
                                ' is set to Nothing.
                                Dim lConvertedValue As Double? = If(lFormattedValue.DecimalValue Is Nothing, Nothing, CType(Convert.ToDouble(lFormattedValue.DecimalValue, CultureInfo.InvariantCulture), Double?))

                                Dim lPropertyInfo As PropertyInfo = lReturnData.GetType().GetProperty(strDispTitle)
                                If (lPropertyInfo Is Nothing) Then
                                    Throw New Exceptions.InconsistencyException(String.Format(GetTranslatedException("PropertyNotFound"), strDispTitle))
                                End If
                                lPropertyInfo.SetValue(lReturnData, lConvertedValue)
                                ' After two layout rows the text looks like
                                ' "LowLimit-1.5#HighLimit-3.0#".
                                lReturnData.ParameterSpecificInfo = lReturnData.ParameterSpecificInfo & strDispTitle & "-" & lFormattedValue.StringValue & "#"
                            Catch ex As Exception
                                'nothing
                            End Try
                        End With
                    End If
                End With

            Next
            ' Drops the trailing "#", so the example above becomes "LowLimit-1.5#HighLimit-3.0";
            ' an empty string is left as it is.
            If lReturnData.ParameterSpecificInfo.Length > 0 Then
                lReturnData.ParameterSpecificInfo = lReturnData.ParameterSpecificInfo.Remove(lReturnData.ParameterSpecificInfo.Length - 1)
            End If

            Return lReturnData
        End Function

        ''' <summary>
        ''' Always returns exactly three DTOs in the order A, B, C; a set with no row still gets a
        ''' DTO carrying the keys, empty warnings and its type letter, so callers can rely on
        ''' position.
        ''' </summary>
        Friend Overloads Function GetSpecHeaders(ByVal aSampleCode As Decimal?, ByVal aParameterGroup As Decimal?, ByVal aParameterGroupNode As Decimal?, ByVal aParameter As Decimal?, ByVal aParameterNode As Decimal?) As List(Of SpecSetDTO) Implements ISampleParametersSpecs.GetSpecHeaders

            ' The same array feeds FindFast and SetKeysAndDefaultValuesForSpecs, which reads index
            ' 0 as sample through index 4 as parameter node, so this order must stay.
            Dim lKeys() = New Object() {aSampleCode, aParameterGroup, aParameterGroupNode, aParameter, aParameterNode}
            Dim lSpecsA = Session.Context.RndvScPaSpa.FindFast(Session.Context, lKeys)
            Dim lSpecsB = Session.Context.RndvScPaSpb.FindFast(Session.Context, lKeys)
            Dim lSpecsC = Session.Context.RndvScPaSpc.FindFast(Session.Context, lKeys)

            Dim lDtos As New List(Of SpecSetDTO)

            Dim lSpecADto As New SpecSetDTO
            Dim lSpecBDto As New SpecSetDTO
            Dim lSpecCDto As New SpecSetDTO

            If lSpecsA IsNot Nothing Then
                Common.CustomMapper.Map(lSpecsA, lSpecADto)
            Else
                SetKeysAndDefaultValuesForSpecs(lSpecADto, lKeys, "A")
            End If
            lDtos.Add(lSpecADto)

            If lSpecsB IsNot Nothing Then
                Common.CustomMapper.Map(lSpecsB, lSpecBDto)
            Else
                SetKeysAndDefaultValuesForSpecs(lSpecBDto, lKeys, "B")
            End If
            lDtos.Add(lSpecBDto)

            If lSpecsC IsNot Nothing Then
                Common.CustomMapper.Map(lSpecsC, lSpecCDto)
            Else
                SetKeysAndDefaultValuesForSpecs(lSpecCDto, lKeys, "C")
            End If
            lDtos.Add(lSpecCDto)

            Return lDtos
        End Function

        ''' <summary>
        ''' Clones every A, B and C row of one parameter from the source sample to the destination
        ''' sample by adding new entities to the context; nothing is saved in this method.
        ''' </summary>
        Friend Function CopySpecs(ByVal aParameterGroup As Decimal?, ByVal aParameterGroupNode As Decimal?, ByVal aParameter As Decimal?, ByVal aParameterNode As Decimal?,
                                  ByVal aSourceSampleId As Decimal?, ByVal aDestinationSampleId As Decimal?) As SpecSetDTO


            Dim lSpecAList As List(Of RndvScPaSpa)
            Dim lSpecB As List(Of RndvScPaSpb)
            Dim lSpecC As List(Of RndvScPaSpc)

            Dim lReturn As New SpecSetDTO
#Disable Warning BC42016 ' Conversion from 'Decimal?' to 'Decimal' is a narrowing conversion.
            ' AsNoTracking returns detached copies, so changing SC below and adding them creates
            ' new rows instead of altering the source rows.
            lSpecAList = Session.Context.RndvScPaSpa.AsNoTracking.Where(Function(lSpecA) lSpecA.SC = aSourceSampleId AndAlso lSpecA.PG = aParameterGroup AndAlso lSpecA.PGNODE = aParameterGroupNode AndAlso lSpecA.PA = aParameter AndAlso lSpecA.PANODE = aParameterNode).ToList()
#Enable Warning BC42016 ' Conversion from 'Decimal?' to 'Decimal' is a narrowing conversion.
            For Each lSource In lSpecAList
                ' Setting SC before AddFast points the new row's key at the destination sample;
                ' WHAT records the copy reason, which differs per set.
                lSource.SC = aDestinationSampleId
                lSource.WHAT = What.CopySample_csSPPA.GetDescription()
                Session.Context.RndvScPaSpa.AddFast(Session.Context, lSource)
                ' Only A rows reach the returned DTO; with several A rows the last one mapped
                ' wins, and with none the DTO stays empty.
                Common.CustomMapper.Map(lSource, lReturn)
            Next

#Disable Warning BC42016 ' Conversion from 'Decimal?' to 'Decimal' is a narrowing conversion.
            lSpecB = Session.Context.RndvScPaSpb.AsNoTracking.Where(Function(lSpecA) lSpecA.SC = aSourceSampleId AndAlso lSpecA.PG = aParameterGroup AndAlso lSpecA.PGNODE = aParameterGroupNode AndAlso lSpecA.PA = aParameter AndAlso lSpecA.PANODE = aParameterNode).ToList()
#Enable Warning BC42016 ' Conversion from 'Decimal?' to 'Decimal' is a narrowing conversion.
            For Each lSource In lSpecB
                lSource.SC = aDestinationSampleId
                lSource.WHAT = What.CopySample_csSPPB.GetDescription()
                Session.Context.RndvScPaSpb.AddFast(Session.Context, lSource)
            Next

#Disable Warning BC42016 ' Conversion from 'Decimal?' to 'Decimal' is a narrowing conversion.
            lSpecC = Session.Context.RndvScPaSpc.AsNoTracking.Where(Function(lSpecA) lSpecA.SC = aSourceSampleId AndAlso lSpecA.PG = aParameterGroup AndAlso lSpecA.PGNODE = aParameterGroupNode AndAlso lSpecA.PA = aParameter AndAlso lSpecA.PANODE = aParameterNode).ToList()
#Enable Warning BC42016 ' Conversion from 'Decimal?' to 'Decimal' is a narrowing conversion.
            For Each lSource In lSpecC
                lSource.SC = aDestinationSampleId
                lSource.WHAT = What.CopySample_csSPPC.GetDescription()
                Session.Context.RndvScPaSpc.AddFast(Session.Context, lSource)
            Next

            Return lReturn

        End Function

#End Region

#Region "AddOrUpdate"

        ''' <summary>
        ''' For each new DTO the old DTO with the same five keys and Type is found; a write happens
        ''' only when such an old DTO exists and differs, so a new DTO with no old counterpart is
        ''' skipped. SingleOrDefault throws if two old DTOs share keys and Type.
        ''' </summary>
        Friend Overloads Sub AddOrUpdate(ByVal aNewSpecs As IEnumerable(Of SpecSetDTO), ByVal aOldSpecs As IEnumerable(Of SpecSetDTO)) Implements ISampleParametersSpecs.AddOrUpdate

            ' Comparer from CompareObjectsUtils set up for SpecSetDTO, used to skip DTOs the
            ' caller did not change.
            Dim comparer = CompareObjectsUtils.GetObjectComparer(GetType(SpecSetDTO))

            For Each newSpec In aNewSpecs
                Dim lOldSpec = aOldSpecs.Where(Function(lOSpec) lOSpec.Sample = newSpec.Sample AndAlso
                                                  lOSpec.ParameterGroup = newSpec.ParameterGroup AndAlso
                                                  lOSpec.ParameterGroupNode = newSpec.ParameterGroupNode AndAlso
                                                  lOSpec.Parameter = newSpec.Parameter AndAlso
                                                  lOSpec.ParameterNode = newSpec.ParameterNode AndAlso
                                                  lOSpec.Type = newSpec.Type).SingleOrDefault()

                If (lOldSpec IsNot Nothing AndAlso Not comparer.Compare(newSpec, lOldSpec).AreEqual) Then
                    ' Type is matched by ordinal comparison, so only upper-case "A", "B" or "C"
                    ' lead to a write; any other value is ignored.
                    If newSpec.Type.Equals("A", StringComparison.Ordinal) Then
                        ' If the row is missing, a new entity is built from the DTO and added with
                        ' a create reason in WHAT; otherwise the DTO is mapped onto the found
                        ' entity and WHAT gets an edit reason.
                        Dim lSpecFromDb = Session.Context.RndvScPaSpa.FindFast(Session.Context, New Object() {newSpec.Sample, newSpec.ParameterGroup, newSpec.ParameterGroupNode,
                                                                                                        newSpec.Parameter, newSpec.ParameterNode})
                        If lSpecFromDb Is Nothing Then
                            Dim lSpec As RndvScPaSpa = CType(CustomMapper.MapDto(newSpec), RndvScPaSpa)
                            lSpec.WHAT = What.CreateSpecForLOParameter_csSPPA.GetDescription()
                            Session.Context.RndvScPaSpa.AddFast(Session.Context, lSpec)
                        Else
                            CustomMapper.Map(newSpec, lSpecFromDb)
                            lSpecFromDb.WHAT = What.EditSpecForLOParameter_csSPPA.GetDescription()
                        End If
                    ElseIf newSpec.Type.Equals("B", StringComparison.Ordinal) Then
                        ' Same create-or-edit flow as set A, against the B entity set and its own
                        ' WHAT reasons.
                        Dim lSpecFromDb = Session.Context.RndvScPaSpb.FindFast(Session.Context, New Object() {newSpec.Sample, newSpec.ParameterGroup, newSpec.ParameterGroupNode,
                                                                                                        newSpec.Parameter, newSpec.ParameterNode})
                        If lSpecFromDb Is Nothing Then
                            Dim lSpec As RndvScPaSpb = CType(CustomMapper.MapDto(newSpec), RndvScPaSpb)
                            lSpec.WHAT = What.CreateSpecForLOParameter_csSPPB.GetDescription()
                            Session.Context.RndvScPaSpb.AddFast(Session.Context, lSpec)
                        Else
                            CustomMapper.Map(newSpec, lSpecFromDb)
                            lSpecFromDb.WHAT = What.EditSpecForLOParameter_csSPPB.GetDescription()
                        End If
                    ElseIf newSpec.Type.Equals("C", StringComparison.Ordinal) Then
                        ' Same create-or-edit flow as set A, against the C entity set and its own
                        ' WHAT reasons.
                        Dim lSpecFromDb = Session.Context.RndvScPaSpc.FindFast(Session.Context, New Object() {newSpec.Sample, newSpec.ParameterGroup, newSpec.ParameterGroupNode,
                                                                                                        newSpec.Parameter, newSpec.ParameterNode})
                        If lSpecFromDb Is Nothing Then
                            Dim lSpec As RndvScPaSpc = CType(CustomMapper.MapDto(newSpec), RndvScPaSpc)
                            lSpec.WHAT = What.CreateSpecForLOParameter_csSPPC.GetDescription()
                            Session.Context.RndvScPaSpc.AddFast(Session.Context, lSpec)
                        Else
                            CustomMapper.Map(newSpec, lSpecFromDb)
                            lSpecFromDb.WHAT = What.EditSpecForLOParameter_csSPPC.GetDescription()
                        End If
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Fills the target, spec and limit fields of each entry from the reanalysis spec rows of
        ''' sets A, B and C, and returns the same list instance; an empty list comes back unchanged.
        ''' </summary>
        Friend Function GetReanalysisValuesFromSpec(ByVal aReanalysisParameterList As List(Of ParameterHeaderDTO)) As List(Of ParameterHeaderDTO)
            If aReanalysisParameterList.Count > 0 Then

                ' All entries are taken to belong to one parameter, so the five keys come from the
                ' first element only. Each .Value throws InvalidOperationException if that key is
                ' Nothing.
                Dim lSample = aReanalysisParameterList.First.SampleId
                Dim lParameterGroup = aReanalysisParameterList.First.ParameterGroup
                Dim lParameterGroupNode = aReanalysisParameterList.First.ParameterGroupNode
                Dim lParameter = aReanalysisParameterList.First.Parameter
                Dim lParameterNode = aReanalysisParameterList.First.ParameterNode

                ' These queries are deferred: nothing runs here, and each SingleOrDefault in the
                ' loop sends its own query, three per list entry.
                Dim lSpecAForCurrentParameter As IQueryable(Of RndvRScPaSpa) = (From lScPa In Session.Context.RndvRScPaSpa
                                                                                Where lScPa.SC = lSample.Value AndAlso lScPa.PG = lParameterGroup.Value AndAlso lScPa.PGNODE = lParameterGroupNode.Value AndAlso lScPa.PA = lParameter.Value AndAlso
                                                                                lScPa.PANODE = lParameterNode.Value)

                Dim lSpecBForCurrentParameter As IQueryable(Of RndvRScPaSpb) = (From lScPb In Session.Context.RndvRScPaSpb
                                                                                Where lScPb.SC = lSample.Value AndAlso lScPb.PG = lParameterGroup.Value AndAlso lScPb.PGNODE = lParameterGroupNode.Value AndAlso lScPb.PA = lParameter.Value AndAlso
                                                                                lScPb.PANODE = lParameterNode.Value)

                Dim lSpecCForCurrentParameter As IQueryable(Of RndvRScPaSpc) = (From lScPc In Session.Context.RndvRScPaSpc
                                                                                Where lScPc.SC = lSample.Value AndAlso lScPc.PG = lParameterGroup.Value AndAlso lScPc.PGNODE = lParameterGroupNode.Value AndAlso lScPc.PA = lParameter.Value AndAlso
                                                                                lScPc.PANODE = lParameterNode.Value)


                For Each lReanalysisParameter In aReanalysisParameterList
                    ' Matches on the entry's reanalysis number; Reanalysis must not be Nothing,
                    ' and SingleOrDefault throws if two rows share it. Without a row the A fields
                    ' keep their previous values.
                    Dim lScPa As RndvRScPaSpa = lSpecAForCurrentParameter.SingleOrDefault(Function(x) x.REANALYSIS = lReanalysisParameter.Reanalysis.Value)
                    If lScPa IsNot Nothing Then
                        lReanalysisParameter.TargetA = lScPa.TARGET
                        lReanalysisParameter.LowSpecA = lScPa.LOW_SPEC
                        lReanalysisParameter.HighSpecA = lScPa.HIGH_SPEC
                        lReanalysisParameter.LowLimitA = lScPa.LOW_LIMIT
                        lReanalysisParameter.HighLimitA = lScPa.HIGH_LIMIT

                    End If
                    ' Same lookup for set B; fields stay untouched when no row exists.
                    Dim lScPb As RndvRScPaSpb = lSpecBForCurrentParameter.SingleOrDefault(Function(x) x.REANALYSIS = lReanalysisParameter.Reanalysis.Value)
                    If lScPb IsNot Nothing Then
                        lReanalysisParameter.TargetB = lScPb.TARGET
                        lReanalysisParameter.LowSpecB = lScPb.LOW_SPEC
                        lReanalysisParameter.HighSpecB = lScPb.HIGH_SPEC
                        lReanalysisParameter.LowLimitB = lScPb.LOW_LIMIT
                        lReanalysisParameter.HighLimitB = lScPb.HIGH_LIMIT

                    End If
                    ' Same lookup for set C; fields stay untouched when no row exists.
                    Dim lScPc As RndvRScPaSpc = lSpecCForCurrentParameter.SingleOrDefault(Function(x) x.REANALYSIS = lReanalysisParameter.Reanalysis.Value)
                    If lScPc IsNot Nothing Then
                        lReanalysisParameter.TargetC = lScPc.TARGET
                        lReanalysisParameter.LowSpecC = lScPc.LOW_SPEC
                        lReanalysisParameter.HighSpecC = lScPc.HIGH_SPEC
                        lReanalysisParameter.LowLimitC = lScPc.LOW_LIMIT
                        lReanalysisParameter.HighLimitC = lScPc.HIGH_LIMIT

                    End If
                Next
            End If
            Return aReanalysisParameterList
        End Function

#End Region


#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Builds the placeholder for a set with no row: keys from the array in the order
        ''' GetSpecHeaders builds it, empty warning texts, and the set letter in Type.
        ''' </summary>
        Private Sub SetKeysAndDefaultValuesForSpecs(aSpecSet As SpecSetDTO, aKeysObject As Object(), aType As String)
            ' Each element is a boxed Decimal? from the caller, so CType restores it, and Nothing
            ' stays Nothing.
            aSpecSet.Sample = CType(aKeysObject(0), Nullable(Of Decimal))
            aSpecSet.ParameterGroup = CType(aKeysObject(1), Nullable(Of Decimal))
            aSpecSet.ParameterGroupNode = CType(aKeysObject(2), Nullable(Of Decimal))
            aSpecSet.Parameter = CType(aKeysObject(3), Nullable(Of Decimal))
            aSpecSet.ParameterNode = CType(aKeysObject(4), Nullable(Of Decimal))
            aSpecSet.WarningLimit = ""
            aSpecSet.WarningSpec = ""
            aSpecSet.WarningTarget = ""
            aSpecSet.Type = aType

        End Sub

        ''' <summary>
        ''' Copies the nine limit columns from any spec entity onto the DTO properties named by
        ''' mMappingDictionary, converting through text so entity and DTO property types may differ.
        ''' </summary>
        Private Sub MapInstances(aInstanceOfSpec As Object, aReturnData As SpecSetDTO)
            Dim lSpecType = aInstanceOfSpec.GetType()
            ' Property lists are built once per entity type and then served from the cache.
            If Not mSpecTypePropertiesCache.ContainsKey(lSpecType) Then
                mSpecTypePropertiesCache.Add(lSpecType, aInstanceOfSpec.GetType().GetProperties().Where(Function(x) x.Name = "LOW_LIMIT" OrElse x.Name = "HIGH_LIMIT" OrElse
                                                                                                          x.Name = "LOW_SPEC" OrElse x.Name = "HIGH_SPEC" OrElse
                                                                                                          x.Name = "TARGET" OrElse x.Name = "LOW_DEV" OrElse
                                                                                                          x.Name = "HIGH_DEV" OrElse x.Name = "REL_LOW_DEV" OrElse
                                                                                                          x.Name = "REL_HIGH_DEV"))
            End If
            For Each lProperty In mSpecTypePropertiesCache(lSpecType)
                Dim lTargetProperty As PropertyInfo = aReturnData.GetType().GetProperty(mMappingDictionary(lProperty.Name))
                Dim lSpecificValue = lProperty.GetValue(aInstanceOfSpec)
                ' The value goes through ToString and the target type's TypeDescriptor converter,
                ' both using the current culture; a Nothing source becomes an empty string, which
                ' a nullable target's converter turns into Nothing.
                Dim lConvertedValue = TypeDescriptor.GetConverter(lTargetProperty.PropertyType).ConvertFromString(If(lSpecificValue IsNot Nothing, lSpecificValue.ToString(), String.Empty))
                lTargetProperty.SetValue(aReturnData, lConvertedValue)
            Next
        End Sub

        ''' <summary>
        ''' Loads the "Limit Overlay" layout from the session cache on first use; later reads return
        ''' the same list held in mLimitOverlayLayout.
        ''' </summary>
        Private ReadOnly Property LimitOverlayLayout As List(Of RndvLyDetails)
            Get
                If mLimitOverlayLayout Is Nothing Then
                    mLimitOverlayLayout = Session.Cache.GetOrAddLayout("Limit Overlay", Session.Context)
                End If
                Return mLimitOverlayLayout
            End Get
        End Property

#End Region

    End Class

End Namespace
