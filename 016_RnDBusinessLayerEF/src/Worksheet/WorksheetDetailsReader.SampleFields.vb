' Fills worksheet detail rows with per-sample data for the requested columns: sample properties,
' sample attributes and sample info fields. Each helper fetches values for the sample keys through
' a reader. Each returned record's SampleId is matched against the assigned samples (SC), and the
' record is written onto the worksheet row found by GetRow from that entry's ROWNR. Properties are
' merged into existing row data, attributes replace it, and info fields are appended.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.DataReader
Imports RnD.BusinessLayer.EF.DataReader.Data
Imports RnD.Common
Imports RnD.Model.EF

Namespace Worksheet

    Friend Partial Class WorksheetDetailsReader
        Inherits SessionObject

#Region "Read method helpers"

        ''' <summary>
        ''' Handles only the column definitions whose PropertyName starts with aPropertyName.
        ''' </summary>
        Private Sub FillAndRemoveNavigationalSampleProperties(aWorksheetDetailsRows As List(Of WorksheetDetailsData.WorksheetDetailsRow),
                aAssignedSamples As List(Of RndvWsSc), aSampleIds As List(Of SampleKeys),
                aPropertiesList As List(Of WorksheetDetailsColumnDefinition),
                aPropertyName As String, aPropertyColumnName As String)
            If aPropertiesList.Any Then
                Dim Properties As List(Of String) =
                    (From item In aPropertiesList
                     Where item.PropertyName.StartsWith(aPropertyName)
                     Select item.PropertyName).ToList

                If Properties.Count > 0 Then
                    Dim propertyValues As List(Of SampleProperties) =
                            SamplePropertyReader.ReadProperties(aSampleIds, Properties)

                    For Each lRow In propertyValues
                        Dim lSampleId As Decimal = lRow.Keys.SampleId
                        ' A sample assigned to several rows is written into each of them, and a
                        ' returned sample with no assignment is skipped.
                        For Each rowNr In From item In aAssignedSamples
                                          Where item.SC = lSampleId
                                          Select nr = item.ROWNR
                            Dim tempRow = GetRow(rowNr, aWorksheetDetailsRows)
                            If tempRow.SampleProperties Is Nothing Then
                                tempRow.SampleProperties = lRow
                            Else
                                ' Existing items come before the new ones, and GroupBy keeps the
                                ' first value per key, so on a duplicate key the row's existing
                                ' value wins: {A:1} merged with {A:2,B:3} gives {A:1,B:3}.
                                tempRow.SampleProperties.Items = tempRow.SampleProperties.Items.Concat(lRow.Items).GroupBy(Function(x) x.Key).ToDictionary(Function(x) x.Key, Function(x) x.First().Value)
                            End If
                        Next
                    Next

                    ' Only the first matching definition is removed, even if several matched.
                    ' Properties.Count > 0 guarantees a match, so this never removes Nothing.
                    aPropertiesList.Remove(aPropertiesList.FirstOrDefault(Function(item) item.PropertyName.StartsWith(aPropertyName)))
                End If
            End If
        End Sub

        Private Sub FillSampleAttributes(aWorksheetDetailsRows As List(Of WorksheetDetailsData.WorksheetDetailsRow), aAssignedSamples As List(Of RndvWsSc),
                                         aSampleIds As List(Of SampleKeys), aAttributesList As List(Of WorksheetDetailsColumnDefinition))
            If aAttributesList.Any Then
                ' The reader's ChildEntityIds must be set before ReadProperties. CDec requires
                ' each PropertyName to be numeric text, otherwise a conversion exception is
                ' thrown.
                SampleAttributeReader.ChildEntityIds = (From x In aAttributesList Select CDec(x.PropertyName)).ToList
                Dim propertyValues As List(Of SampleAttrs) = SampleAttributeReader.ReadProperties(aSampleIds)

                For Each lRow In propertyValues
                    Dim lSampleId As Decimal = lRow.Keys.SampleId
                    For Each rowNr In From item In aAssignedSamples
                                      Where item.SC = lSampleId
                                      Select nr = item.ROWNR
                        Dim tempRow = GetRow(rowNr, aWorksheetDetailsRows)
                        ' Assignment replaces any earlier attributes on the row, so if a sample is
                        ' returned twice, the last record wins.
                        tempRow.SampleAttributes = lRow
                    Next
                Next
            End If
        End Sub

        Private Sub FillSampleInfoFields(aWorksheetDetailsRows As List(Of WorksheetDetailsData.WorksheetDetailsRow),
                                         aAssignedSamples As List(Of RndvWsSc), aSampleIds As List(Of SampleInfoFieldKeys),
                                         aInfoFieldsList As List(Of WorksheetDetailsColumnDefinition))
            If aInfoFieldsList.Any Then
                ' As with attributes, the ids are set on the reader first, and each PropertyName
                ' must convert to Decimal.
                SampleInfoFieldReader.ChildEntityIds = (From x In aInfoFieldsList Select CDec(x.PropertyName)).ToList
                Dim propertyValues As List(Of SampleInfoFields) = SampleInfoFieldReader.ReadProperties(aSampleIds)

                For Each lRow In propertyValues
                    Dim lSampleId As Decimal = lRow.Keys.SampleId
                    For Each rowNr In From item In aAssignedSamples
                                      Where item.SC = lSampleId
                                      Select nr = item.ROWNR
                        Dim tempRow = GetRow(rowNr, aWorksheetDetailsRows)
                        ' Appends rather than replaces, so the row's SampleInfoFields collection
                        ' must already exist, and repeated calls accumulate entries.
                        tempRow.SampleInfoFields.Add(lRow)
                    Next
                Next
            End If
        End Sub

#End Region

    End Class

End Namespace
