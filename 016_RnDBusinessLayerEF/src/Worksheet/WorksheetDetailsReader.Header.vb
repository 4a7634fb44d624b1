' Builds the column header definitions for a worksheet's details view and fills in column titles
' read from method properties. GetWorksheetDetailsHeader loads the worksheet's sample-method rows
' and passes them to GetWorksheetDetailsLayoutDefinition for the base layout. It then looks up the
' selected property values only for columns that carry a TitlePropertySelector. If any worksheet
' row matches a reanalysis record, titles come from ReanalyzedMethodPropertyReader, keyed also by
' reanalysis; otherwise MethodPropertyReader supplies them, and columns listed in
' mPropertiesWithoutFormat lose formatting. The definitions are changed in place and returned.
Imports EC = RnD.Common.Enums.EnumExtensions
Imports RnD.BusinessLayer.EF.DataReader
Imports RnD.BusinessLayer.EF.DataReader.Data
Imports RnD.Common.PostSharp.Aspects
Imports RnD.Model.EF
Imports RnD.Messages


Namespace Worksheet
    Partial Friend Class WorksheetDetailsReader
        Inherits Base.SessionObject

        <WithPerformanceInformation("WorksheetDetailsReader.GetWorksheetDetailsHeader")>
        <TotalPerformanceInformationAspect(Category.BusinessLayer)>
        Friend Function GetWorksheetDetailsHeader(ByVal aWorksheetId As Decimal) As List(Of WorksheetDetailsColumnDefinition)
            Dim outputDefinitions As List(Of WorksheetDetailsColumnDefinition)
            ' ToList runs the query once, so the same rows serve both the layout builder and the
            ' key list built below.
            Dim lMethods As List(Of RndvWsScMe) = Me.Session.Context.RndvWsScMe.Where(Function(x) x.WS = aWorksheetId).ToList()
            outputDefinitions = GetWorksheetDetailsLayoutDefinition(aWorksheetId, lMethods)

            ' With no method rows, the layout is returned as built and no titles are resolved.
            If lMethods IsNot Nothing AndAlso lMethods.Count > 0 Then
                Dim lTitlePropertySelectors As List(Of String) = Nothing

                ' Property lookups are skipped entirely when no column takes its title from a
                ' property.
                If outputDefinitions.Any(Function(x) String.IsNullOrEmpty(x.TitlePropertySelector) = False) = True Then
                    ' Builds one key per worksheet row from its seven identifying fields; these
                    ' keys are used only in the branch without reanalysis.
                    Dim lMethodsKeys = lMethods.Select(Function(x) New MethodKeys() With {.SampleId = x.SC, .ParameterGroupId = x.PG, .ParameterGroupNode = x.PGNODE, .ParameterId = x.PA, .ParameterNode = x.PANODE, .MethodId = x.ME, .MethodNode = x.MENODE}).ToList()
                    lTitlePropertySelectors = outputDefinitions.Where(Function(x) String.IsNullOrEmpty(x.TitlePropertySelector) = False).Select(Function(x) x.TitlePropertySelector).ToList()

                    ' Deferred query that joins worksheet rows to the reanalysis view on all seven
                    ' keys plus the reanalysis number, so only rows with a matching reanalysis
                    ' record remain.
                    Dim lReanalyzedQuery = (From wsscme In Me.Session.Context.RndvWsScMe
                                            Join scme In Me.Session.Context.RndvRScMe
                                            On New With {wsscme.SC, wsscme.PG, wsscme.PGNODE, wsscme.PA, wsscme.PANODE, wsscme.ME, wsscme.MENODE, wsscme.REANALYSIS} Equals New With {scme.SC, scme.PG, scme.PGNODE, scme.PA, scme.PANODE, scme.ME, scme.MENODE, scme.REANALYSIS}
                                            Where wsscme.WS = aWorksheetId AndAlso wsscme.REANALYSIS = scme.REANALYSIS
                                            Select New ReanalyzedMethodKeys With {.SampleId = wsscme.SC, .ParameterGroupId = wsscme.PG, .ParameterGroupNode = wsscme.PGNODE, .ParameterId = wsscme.PA, .ParameterNode = wsscme.PANODE, .MethodId = wsscme.ME, .MethodNode = wsscme.MENODE, .Reanalysis = wsscme.REANALYSIS})

                    ' A single match is enough to send every title lookup through the
                    ' reanalysis-aware reader.
                    If lReanalyzedQuery.Any() Then
                        Dim lReanalyzedProperties As List(Of ReanalyzedMethodProperties) = ReanalyzedMethodPropertyReader.ReadProperties(lReanalyzedQuery, lTitlePropertySelectors)
                        For Each lDefinition In outputDefinitions.Where(Function(x) String.IsNullOrEmpty(x.TitlePropertySelector) = False)
                            ' Matches on the seven keys plus Reanalysis; the definition's
                            ' SampleBasedMethodId is compared with the key's SampleId.
                            Dim lProperty = lReanalyzedProperties.FirstOrDefault(Function(x) x.Keys.SampleId = lDefinition.SampleBasedMethodId AndAlso x.Keys.ParameterGroupId = lDefinition.ParameterGroupId AndAlso x.Keys.ParameterGroupNode = lDefinition.ParameterGroupNode AndAlso x.Keys.ParameterId = lDefinition.ParameterId AndAlso x.Keys.ParameterNode = lDefinition.ParameterNode AndAlso x.Keys.MethodId = lDefinition.MethodId AndAlso x.Keys.MethodNode = lDefinition.MethodNode AndAlso x.Keys.Reanalysis = lDefinition.Reanalysis)
                            ' When no property set matches the definition, the title set by the
                            ' layout builder is kept unchanged.
                            If lProperty IsNot Nothing Then
                                If lProperty.Items.ContainsKey(lDefinition.TitlePropertySelector) Then
                                    lDefinition.Title = lProperty.Items.Item(lDefinition.TitlePropertySelector).ToString()
                                Else
                                    ' A matching property set that lacks the selected field yields
                                    ' an empty title rather than the layout's title.
                                    lDefinition.Title = ""
                                End If
                            End If
                        Next
                    Else
                        Dim lProperties As System.Collections.Generic.List(Of MethodProperties) = MethodPropertyReader.ReadProperties(lMethodsKeys, lTitlePropertySelectors)
                        For Each lDefinition In outputDefinitions.Where(Function(x) String.IsNullOrEmpty(x.TitlePropertySelector) = False)
                            ' Same match as in the reanalysis branch, without the Reanalysis key.
                            Dim lProperty = lProperties.FirstOrDefault(Function(x) x.Keys.SampleId = lDefinition.SampleBasedMethodId AndAlso x.Keys.ParameterGroupId = lDefinition.ParameterGroupId AndAlso x.Keys.ParameterGroupNode = lDefinition.ParameterGroupNode AndAlso x.Keys.ParameterId = lDefinition.ParameterId AndAlso x.Keys.ParameterNode = lDefinition.ParameterNode AndAlso x.Keys.MethodId = lDefinition.MethodId AndAlso x.Keys.MethodNode = lDefinition.MethodNode)
                            If lProperty IsNot Nothing Then
                                If lProperty.Items.ContainsKey(lDefinition.TitlePropertySelector) Then
                                    lDefinition.Title = lProperty.Items.Item(lDefinition.TitlePropertySelector).ToString()
                                Else
                                    lDefinition.Title = ""
                                End If
                            End If

                            ' This runs for every title-selector column, whether or not a property
                            ' matched, and only in this branch; in the reanalysis branch
                            ' ShouldApplyFormat stays as the layout set it.
                            If mPropertiesWithoutFormat.Contains(lDefinition.PropertyName) Then
                                lDefinition.ShouldApplyFormat = False
                            End If
                        Next
                    End If
                End If
            End If

            Return outputDefinitions
        End Function

    End Class
End Namespace
