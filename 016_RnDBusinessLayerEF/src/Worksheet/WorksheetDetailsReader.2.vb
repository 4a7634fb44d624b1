Imports System.Data.Entity
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Base
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports System.Linq.Expressions
Imports RnD.Common.Extensions
Imports RnD.BusinessLayer.EF.DataReader.Data

Namespace Worksheet
    Partial Friend Class WorksheetDetailsReader
        Inherits SessionObject

        Friend Function GetWorksheetDetailsData(ByVal aWorksheetId As Decimal, ByVal aSkip As Integer, ByVal aTake As Integer, ByVal aColumnDefinitions As List(Of WorksheetDetailsColumnDefinition)) As WorksheetDetailsData
            Dim reloadedWorksheet = Session.Context.RndvWs.FindFast(Session.Context, aWorksheetId)
            Dim worksheetDetailsData As New WorksheetDetailsData() With {
                .Rows = New List(Of WorksheetDetailsData.WorksheetDetailsRow),
                .TotalRows = Convert.ToInt32(reloadedWorksheet.MAX_ROWS),
                .HasCalculatedMethodCells = False}

            ' The page covers row numbers aSkip+1 to aSkip+aTake. For example, aSkip = 20 and
            ' aTake = 10 read rows 21 to 30.
            Dim wsScRowNumberLimit As Integer = aSkip + aTake
            Dim rtrndvWsScs As List(Of RnD.Model.EF.RndvWsSc)
            rtrndvWsScs = (From x In Session.Context.RndvWsSc
                        Where x.WS = aWorksheetId AndAlso
                            x.ROWNR > aSkip AndAlso
                            x.ROWNR <= wsScRowNumberLimit
                        Select x).ToList
            ' With no sample rows in the window, Rows stays empty, but TotalRows still reports the
            ' worksheet's MAX_ROWS.
            If rtrndvWsScs.Any Then
                Dim rtrndvWsScMes As List(Of RnD.Model.EF.RndvWsScMe)
                ' Method rows use the same row-number window as the sample rows, so only methods
                ' on this page's rows are loaded.
                rtrndvWsScMes = (From x In Session.Context.RndvWsScMe
                            Where x.WS = aWorksheetId AndAlso
                                x.ROWNR > aSkip AndAlso
                                x.ROWNR <= wsScRowNumberLimit
                            Select x).ToList

                ' A sample can sit on more than one row. Distinct keeps one key per sample for the
                ' lookups that follow.
                Dim sampleIds As IEnumerable(Of Decimal?) = (From x In rtrndvWsScs
                                                            Select x.SC).Distinct
                ' Every sample row in the window must carry a sample id, since .Value is read for
                ' each one.
                Dim rtrndvScKeys As List(Of SampleKeys) = sampleIds.Select(Function(x) New SampleKeys With
                                                                                         {
                                                                                            .SampleId = x.Value}).ToList
                ' This query is not run here. It runs when it is projected to keys and
                ' materialized below.
                Dim rtrndvScIis = From x In Session.Context.RndvScIi
                                Where sampleIds.Contains(x.SC)

                Dim rtrndvScIiKeys As List(Of SampleInfoFieldKeys) = (From x In rtrndvScIis
                                                                    Select (New SampleInfoFieldKeys With
                                                                                {.SampleId = x.SC,
                                                                                 .InfoCardId = x.IC,
                                                                                 .InfoCardNode = x.ICNODE,
                                                                                 .InfoFieldId = x.II})).ToList
                Dim reanalyzedMethods As List(Of ReanalyzedMethodKeys) = (From x In rtrndvWsScMes
                                                            Select (New ReanalyzedMethodKeys With
                                                                                {.SampleId = x.SC,
                                                                                .ParameterGroupId = x.PG,
                                                                                .ParameterGroupNode = x.PGNODE,
                                                                                .ParameterId = x.PA,
                                                                                .ParameterNode = x.PANODE,
                                                                                .MethodId = x.ME,
                                                                                .MethodNode = x.MENODE,
                                                                                .Reanalysis = x.REANALYSIS})).ToList

                ' Method cells are ensured only when a worksheet-cell column is requested, and
                ' before FillMethodCellValues reads them.
                If aColumnDefinitions.Any(Function(x) x.ObjectType = ObjectType.WorksheetCell) Then
                    EnsureMethodCellsOfMethods(reanalyzedMethods)
                End If

                FillSampleProperties(aWorksheetId, worksheetDetailsData.Rows, rtrndvWsScs, rtrndvScKeys, (From x In aColumnDefinitions
                                    Where x.ObjectType = ObjectType.Sample).ToList)
                FillSampleAttributes(worksheetDetailsData.Rows, rtrndvWsScs, rtrndvScKeys, (From x In aColumnDefinitions
                                    Where x.ObjectType = ObjectType.AttributeDefinition).ToList)

                FillSampleInfoFields(worksheetDetailsData.Rows, rtrndvWsScs, rtrndvScIiKeys, (From x In aColumnDefinitions
                                    Where x.ObjectType = ObjectType.InfoField).ToList)

                ' Method property and attribute columns are filled only when the page has at least
                ' one method.
                If (reanalyzedMethods.Any) Then
                    FillSampleMethodProperties(worksheetDetailsData.Rows, rtrndvWsScs, rtrndvWsScMes, aWorksheetId, aSkip, wsScRowNumberLimit, (From x In aColumnDefinitions
                                    Where x.ObjectType = ObjectType.MethodProperty).ToList)
                    FillSampleMethodAttributes(worksheetDetailsData.Rows, rtrndvWsScMes, reanalyzedMethods, (From x In aColumnDefinitions
                                    Where x.ObjectType = ObjectType.AttributeDefinitionMethod).ToList)
                End If

                Dim hasCalculatedMethodCells As Boolean = False
                ' Cell values are filled even when no methods were found; the output flag starts
                ' False.
                FillMethodCellValues(worksheetDetailsData.Rows, rtrndvWsScMes, aWorksheetId, aSkip, wsScRowNumberLimit, (From x In aColumnDefinitions
                                    Where x.ObjectType = ObjectType.WorksheetCell).ToList, hasCalculatedMethodCells)

                ' The result flag is only ever raised here, never cleared.
                If (hasCalculatedMethodCells) Then worksheetDetailsData.HasCalculatedMethodCells = True

            End If

            Return worksheetDetailsData
        End Function

    End Class
End Namespace
