' Turns a worksheet's layout into column definitions and fills sample property values into
' worksheet detail rows. GetWorksheetDetailsLayoutDefinition loads the layout details through
' GetWorksheetDetailsLayoutDetails and gets each detail's columns from
' GetColumnDefinitionsForLayoutDetail. When a detail of type LayoutColumnId.MeTp uses the ~ANY~
' selector, it first collects the assigned method ids so that a wildcard column can be expanded
' into one column per method. FillSampleProperties reads the requested properties plus a status
' style value per sample and merges them into every row that sample occupies.
' EnsureMethodCellsOfMethods creates method cells for key sets whose cells are reported missing.
Imports System.ComponentModel
Imports System.Security
Imports PostSharp.Aspects
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.DataReader.Data
Imports RnD.BusinessLayer.EF.Sample
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Exceptions
Imports RnD.Common.Enums
Imports RnD.Common.Extensions
Imports RnD.Model.EF

Namespace Worksheet
Partial Friend Class WorksheetDetailsReader
    Inherits SessionObject

#Region "Methods"
#Region "Public"


#Region "GetDetailData"
    ''' <summary>
    ''' Columns come back in layout detail order. Each detail yields one column, or one per distinct
    ''' assigned method for a wildcard method-definition column.
    ''' </summary>
    Friend Function GetWorksheetDetailsLayoutDefinition(ByVal aWorksheetId As Decimal, Optional ByVal aAssignedMethods As List(Of RndvWsScMe) = Nothing) As List(Of WorksheetDetailsColumnDefinition)

        ' Throws a BusinessException if the worksheet has no layout; see
        ' GetWorksheetDetailsLayoutDetails.
        Dim lLayoutDetailResults As List(Of LayoutDetailDTO) = GetWorksheetDetailsLayoutDetails(aWorksheetId)
        Dim lResultproperties As New List(Of WorksheetDetailsColumnDefinition)

        ' Stays Nothing unless some detail is a wildcard MeTp column, so assigned methods are only
        ' loaded when expansion may happen.
        Dim lAllDistinctAssignedMethodDefinitionIds As List(Of Decimal) = Nothing

        If lLayoutDetailResults.Any(Function(x) x.ComputedIdSelector = "~ANY~" AndAlso x.ComputedTypeId = LayoutColumnId.MeTp) Then

            ' A list passed in by the caller avoids the query; otherwise all assigned method rows
            ' of this worksheet are loaded.
            Dim lAssignedMethodDefinitions As List(Of RndvWsScMe) = If(aAssignedMethods,
                                                                       Session.Context.RndvWsScMe _
                                                                          .Where(Function(x) x.WS = aWorksheetId).ToList)

            ' Enumerable.OrderBy is stable, so in these three chained OrderBy calls the last one
            ' is the primary key. The rows sort by PGNODE, then PANODE, then MENODE, and Distinct
            ' keeps the first occurrence of each ME. Example: rows (PG1, PA2, ME 7), (PG1, PA1, ME
            ' 9) and (PG0, PA5, ME 7) sort to ME 7, 9, 7, which gives ids [7, 9].
            lAllDistinctAssignedMethodDefinitionIds = lAssignedMethodDefinitions.OrderBy(Function(x) x.MENODE).OrderBy(Function(x) x.PANODE).OrderBy(Function(x) x.PGNODE).Select(Function(x) x.ME).Distinct().ToList
        End If

        For Each lLayoutDetail In lLayoutDetailResults
            lResultproperties.AddRange(GetColumnDefinitionsForLayoutDetail(lLayoutDetail, lAllDistinctAssignedMethodDefinitionIds))
        Next

        Return lResultproperties

    End Function

    ''' <summary>
    ''' Cells are created only where CheckIfMethodCellsAreCreated returns False. The header from
    ''' SampleParameterMethods.GetHeader, read with the same seven keys, is what CreateMethodCells
    ''' is given.
    ''' </summary>
    Private Sub EnsureMethodCellsOfMethods(ByVal aMethodIdSets As IEnumerable(Of DataReader.Data.MethodKeys))

        For Each lMethodIdSet In aMethodIdSets
            If Not SampleMethodCells.CheckIfMethodCellsAreCreated(lMethodIdSet.SampleId, lMethodIdSet.ParameterGroupId, lMethodIdSet.ParameterGroupNode, lMethodIdSet.ParameterId, lMethodIdSet.ParameterNode, lMethodIdSet.MethodId, lMethodIdSet.MethodNode) Then
                Dim lAssignedMethodDTO = SampleParameterMethods.GetHeader(lMethodIdSet.SampleId, lMethodIdSet.ParameterGroupId, lMethodIdSet.ParameterGroupNode, lMethodIdSet.ParameterId, lMethodIdSet.ParameterNode, lMethodIdSet.MethodId, lMethodIdSet.MethodNode)
                SampleMethodCells.CreateMethodCells(lAssignedMethodDTO)
            End If
        Next

    End Sub

    ''' <summary>
    ''' The base definition is added to the list before it is finished. Because the list holds that
    ''' same object, the later settings of ObjectDefinitionId or ObjectDefinitionTextId appear in
    ''' the result.
    ''' </summary>
    Friend Function GetColumnDefinitionsForLayoutDetail(ByVal aLayoutDetail As LayoutDetailDTO, ByVal aAllDistinctAssignedMethodDefinitionIds As List(Of Decimal)) As List(Of WorksheetDetailsColumnDefinition)

        Dim lColumnDefinitionsForLayoutDetail As New List(Of WorksheetDetailsColumnDefinition)

        Dim lBasePropertyDefinition = New WorksheetDetailsColumnDefinition With
            {.Editable = (aLayoutDetail.ColumnProtected <> NullableBool.True),
             .ObjectType = LayoutHelper.DetermineObjectType(aLayoutDetail),
             .PropertyName = aLayoutDetail.ComputedPropertySelector,
             .Hidden = aLayoutDetail.ColumnHidden,
             .Title = aLayoutDetail.DisplayTitle,
             .DisplayWidth = aLayoutDetail.DisplayWidth
            }
        ' PropertyName starts as the raw selector and is then replaced by the entity property name
        ' resolved for the determined object type.
        lBasePropertyDefinition.PropertyName = LayoutHelper.GetEntityPropertyName(lBasePropertyDefinition.ObjectType, lBasePropertyDefinition.PropertyName)
        ' Without the title convention, the selector is an empty string rather than Nothing.
        lBasePropertyDefinition.TitlePropertySelector = If(aLayoutDetail.ComputedTitleUsesConvention,
                                                           LayoutHelper.GetEntityPropertyName(lBasePropertyDefinition.ObjectType, aLayoutDetail.ComputedTitlePropertySelector),
                                                           "")

        lColumnDefinitionsForLayoutDetail.Add(lBasePropertyDefinition)

        ' A specific method-definition column needs a numeric id. An empty selector raises the
        ' translated MethodSelector BusinessException, and a non-numeric one makes Decimal.Parse
        ' throw a FormatException.
        If lBasePropertyDefinition.ObjectType = ObjectType.MethodDefinitionProperty AndAlso Not aLayoutDetail.ComputedIdSelector = "~ANY~" Then
            If String.IsNullOrEmpty(aLayoutDetail.ComputedIdSelector) Then
                Throw New BusinessException(GetTranslatedException("MethodSelector"))
            End If

            lBasePropertyDefinition.ObjectDefinitionId = Decimal.Parse(aLayoutDetail.ComputedIdSelector)
        End If

        ' Method columns keep their selector as a text id and may not be empty or use the
        ' wildcard.
        If lBasePropertyDefinition.ObjectType = ObjectType.Method Then
            If String.IsNullOrEmpty(aLayoutDetail.ComputedIdSelector) OrElse aLayoutDetail.ComputedIdSelector = "~ANY~" Then
                Throw New BusinessException(GetTranslatedException("MethodCellSelector"))
            End If

            lBasePropertyDefinition.ObjectDefinitionTextId = aLayoutDetail.ComputedIdSelector
        End If

        ' Wildcard expansion gives the first id to the base column and, for each later id, adds a
        ' copy with identical settings. Example: ids [7, 9, 12] produce three columns with
        ' ObjectDefinitionId 7, 9 and 12. With an empty id list, the base column keeps the
        ' ObjectDefinitionId it was created with.
        If aLayoutDetail.ComputedIdSelector = "~ANY~" AndAlso lBasePropertyDefinition.ObjectType = ObjectType.MethodDefinitionProperty AndAlso aAllDistinctAssignedMethodDefinitionIds.Any Then
            lBasePropertyDefinition.ObjectDefinitionId = aAllDistinctAssignedMethodDefinitionIds(0)

            ' The loop starts at 1 because index 0 already went to the base column.
            For lIndex = 1 To aAllDistinctAssignedMethodDefinitionIds.Count - 1
                lColumnDefinitionsForLayoutDetail.Add(New WorksheetDetailsColumnDefinition With
                    {.Editable = lBasePropertyDefinition.Editable,
                     .ObjectDefinitionId = aAllDistinctAssignedMethodDefinitionIds(lIndex),
                     .ObjectType = lBasePropertyDefinition.ObjectType,
                     .PropertyName = lBasePropertyDefinition.PropertyName,
                     .Title = lBasePropertyDefinition.Title,
                     .Hidden = lBasePropertyDefinition.Hidden,
                     .DisplayWidth = lBasePropertyDefinition.DisplayWidth,
                     .TitlePropertySelector = lBasePropertyDefinition.TitlePropertySelector
                    }
                )
            Next
        End If

        Return lColumnDefinitionsForLayoutDetail
    End Function

#End Region

#End Region

#Region "Private"

#Region "Worksheet definition"

    ''' <summary>
    ''' The layout id is reached through the worksheet's RndvWt navigation. FirstOrDefault gives
    ''' Nothing both when the worksheet is missing and when WS_LY is null, and either case raises
    ''' the WorkSheetLayout BusinessException.
    ''' </summary>
    Private Function GetWorksheetDetailsLayoutDetails(ByVal aWorksheetId As Decimal) As List(Of LayoutDetailDTO)

        Dim lLayoutId = (From lWorksheet In Session.Context.RndvWs Where lWorksheet.WS = aWorksheetId Select lWorksheet.RndvWt.WS_LY).FirstOrDefault
        If Not lLayoutId.HasValue Then
            Throw New BusinessException(GetTranslatedException("WorkSheetLayout"))
        End If

        Return New [Layout].Layout(Session).GetLayoutDetailsBasedOnId(lLayoutId.Value)
    End Function

#End Region

    ''' <summary>
    ''' Does nothing when no properties are requested. Otherwise the status and life-cycle
    ''' description properties are handled first by FillAndRemoveNavigationalSampleProperties. The
    ''' remaining properties are then read in one SamplePropertyReader call per sample key.
    ''' </summary>
    Private Sub FillSampleProperties(ByVal aWorksheetId As Decimal, ByVal aWorksheetDetailsRows As List(Of WorksheetDetailsData.WorksheetDetailsRow), ByVal aAssignedSamples As List(Of RndvWsSc), ByVal aSampleIds As List(Of DataReader.Data.SampleKeys), ByVal aPropertiesList As List(Of WorksheetDetailsColumnDefinition))

        If aPropertiesList.Any Then
            Dim lStatusDescriptionPropertyName = Utils.GetLocalizedPropertyName(Of SampleSequenceRecord, String)(Function(x) x.RndvSs.DESCRIPTION)
            FillAndRemoveNavigationalSampleProperties(aWorksheetDetailsRows, aAssignedSamples, aSampleIds, aPropertiesList, LayoutHelper.SampleStatusDescription, lStatusDescriptionPropertyName)

            Dim lLifeCycleStateDescriptionPropertyName = Utils.GetLocalizedPropertyName(Of SampleSequenceRecord, String)(Function(x) x.RndvLc.DESCRIPTION)
            FillAndRemoveNavigationalSampleProperties(aWorksheetDetailsRows, aAssignedSamples, aSampleIds, aPropertiesList, LayoutHelper.LifeCycleDescription, lLifeCycleStateDescriptionPropertyName)

            ' The "" key asks for the listed property names, and the status entity set entry adds
            ' the style property. The name list is projected here, after both navigational calls,
            ' so it reflects aPropertiesList as those calls leave it.
            Dim lStatusEntities = SamplePropertyReader.ReadProperties(aSampleIds,
                                                            New Dictionary(Of String, List(Of String)) From {
                                                                {"", aPropertiesList.Select(Function(x) x.PropertyName).ToList
                                                                },
                                                                {mStatusEntitySetName, New List(Of String) From {mStatusStyleProperty}
                                                                }
                                                            },
                                                            Nothing)

            For Each lStatusItem In lStatusEntities
                Dim lSampleId = lStatusItem.Keys.SampleId
                ' One sample can be assigned to several rows, and each of those rows receives its
                ' values.
                For Each lStatusSample In aAssignedSamples.Where(Function(x) x.SC = lSampleId)
                    Dim lWorksheetDetailsRow = GetRow(lStatusSample.ROWNR, aWorksheetDetailsRows)

                    ' A row's first result is taken as is. Later results are merged by key, and on
                    ' a duplicate key the value already on the row wins because it comes first in
                    ' the concatenation.
                    If lWorksheetDetailsRow.SampleProperties Is Nothing Then
                        lWorksheetDetailsRow.SampleProperties = lStatusItem
                    Else
                        lWorksheetDetailsRow.SampleProperties.Items = lWorksheetDetailsRow.SampleProperties.Items.Concat(lStatusItem.Items) _
                                                                                                 .GroupBy(Function(x) x.Key) _
                                                                                                 .ToDictionary(Function(x) x.Key, Function(x) x.First.Value)
                    End If

                    ' Recomputed for each matched row, after its sample properties are filled.
                    lWorksheetDetailsRow.FixedPosition = GetFixedPositionFromConfiguration(aWorksheetId, lWorksheetDetailsRow, lStatusSample)
                Next
            Next
        End If
    End Sub

#End Region
#End Region
End Class
End Namespace
