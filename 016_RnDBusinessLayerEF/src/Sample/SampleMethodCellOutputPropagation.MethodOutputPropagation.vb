' Copies a method cell's output into a stored method record of the same sample, either as a result
' value or as a single method property. Result propagation first finds the target method row from
' the output's save coordinates. If a row is found, it rewrites the value only when the converted
' observation differs. If none is found, it creates a method, and for CreateNew "2" a parameter
' first, while a value-list handler listens to saved stubs. Property propagation needs the exact
' method row and raises all save errors together. Both paths finish with UpdateSaveOutput.
Imports System.Data.Entity
Imports PostSharp.Patterns.Diagnostics

Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Model
Imports RnD.Customizations.Interfaces.Contexts
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods


Namespace Sample
    Partial Public Class SampleMethodCellOutputPropagation
        Inherits BusinessObject

        <Log>
        Private Sub MethodResultOutputPropagation(aMethodCell As MethodCellStub, lMethodCellOutputStub As MethodCellOutputStub,
                                                  lValueListHandler As ValueListPropagationHandler)

            Dim lRef = aMethodCell
            Dim lRefModel As RndvScMe

            ' The first character of Format, lowercased, is passed to the value-list handler; an
            ' empty or whitespace Format yields the null character instead.
            Dim lFormatChar As Char = If(String.IsNullOrWhiteSpace(lRef.Format), ControlChars.NullChar, Char.ToLower(lRef.Format(0)))

            ' When all save coordinates except the method node equal the cell's own, the target is
            ' the cell's own row, fetched with the cell's method node.
            If lMethodCellOutputStub.SaveParameterGroup = lRef.ParameterGroup AndAlso
               lMethodCellOutputStub.SaveParameterGroupNode = lRef.ParameterGroupNode AndAlso
               lMethodCellOutputStub.SaveParameter = lRef.Parameter AndAlso
               lMethodCellOutputStub.SaveParameterNode = lRef.ParameterNode AndAlso
               lMethodCellOutputStub.SaveMethod = lRef.Method Then

                lRefModel = Session.Context.RndvScMe.FindFast(Session.Context, lRef.SampleId, lRef.ParameterGroup, lRef.ParameterGroupNode,
                                                              lRef.Parameter, lRef.ParameterNode, lRef.Method, lRef.MethodNode)
            Else
                ' This flag is set when only the method differs from the cell and the parameter
                ' group and parameter are the same.
                Dim lIsMethodJoinedPoc As Boolean = False

                If lMethodCellOutputStub.SaveParameterGroup = lRef.ParameterGroup AndAlso
                   lMethodCellOutputStub.SaveParameterGroupNode = lRef.ParameterGroupNode AndAlso
                   lMethodCellOutputStub.SaveParameter = lRef.Parameter AndAlso
                   lMethodCellOutputStub.SaveParameterNode = lRef.ParameterNode Then
                    lIsMethodJoinedPoc = True
                End If

                ' The MENODE filter pins the save method node. When joined, rows are ranked by
                ' distance from the cell's method node. Otherwise that distance term is zero for
                ' every row, so node order alone decides. With no match, the result is Nothing.
                lRefModel = (From lMe In Session.Context.RndvScMe
                             Where lMe.SC = lRef.SampleId AndAlso lMe.PG = lMethodCellOutputStub.SaveParameterGroup AndAlso
                                 lMe.PGNODE = lMethodCellOutputStub.SaveParameterGroupNode AndAlso lMe.PA = lMethodCellOutputStub.SaveParameter AndAlso
                                 lMe.PANODE = lMethodCellOutputStub.SaveParameterNode AndAlso lMe.ME = lMethodCellOutputStub.SaveMethod AndAlso
                                 lMe.MENODE = lMethodCellOutputStub.SaveMethodNode
                             Order By Math.Abs(lMe.MENODE - If(lIsMethodJoinedPoc, lRef.MethodNode.Value, lMe.MENODE)), lMe.MENODE).FirstOrDefault
            End If

            ' Initialised before branching, so the handler is ready either to receive the existing
            ' entity or to react to StubSaved during creation.
            lValueListHandler.Init(GetType(RndvScMe), lRef, lFormatChar)

            If lRefModel IsNot Nothing Then

                Dim lMethodStub As New MethodStub
                CustomMapper.Map(lRefModel, lMethodStub)

                ' The output value is converted from the output stub's unit and format into the
                ' stored method's unit and format before comparing.
                Dim lTransformedObservation = TransformResult(lMethodCellOutputStub, lMethodCellOutputStub.Unit, lMethodCellOutputStub.Format,
                                                              lRefModel.UNIT, lRefModel.FORMAT)

                ' Both the numeric and the string value are compared, so an unchanged result
                ' causes no save and no destination update.
                If lMethodStub.ValueF.AreNotEqual(lTransformedObservation.DecimalValue) OrElse
                                String.Compare(lMethodStub.ValueS, lTransformedObservation.StringValue) <> 0 Then
                    lMethodStub.ValueF = lTransformedObservation.DecimalValue
                    lMethodStub.ValueS = lTransformedObservation.StringValue
                    TryOverrideFormatAndUnit(lMethodStub, lMethodCellOutputStub.Format, lMethodCellOutputStub.Unit)
                    lMethodStub.ModifyFlag = -1

                    ' An existing start date is kept; only a missing one is filled with the client
                    ' time zone's current time.
                    If Not lMethodStub.ExecutionStartDate.HasValue Then
                        lMethodStub.ExecutionStartDate = TimeZone.ClientTimeZoneNow
                    End If

                    Method.SaveMethodResult(lMethodStub)
                    lValueListHandler.SetDestinationEntity(lRefModel)
                    ' The reanalysis value of the saved method is copied back onto the output
                    ' stub.
                    lMethodCellOutputStub.SaveReanalysis = lMethodStub.Reanalysis

                End If

                ' This runs whether or not the value changed.
                UpdateSaveOutput(lMethodCellOutputStub)
            Else
                Dim lMeVersion As Decimal = InternalSearchMtVersion(lMethodCellOutputStub)

                ' The handler is subscribed only while new stubs are saved. Finally removes it
                ' even on failure, so later saves on Method do not reach this handler.
                AddHandler Method.StubSaved, AddressOf lValueListHandler.Handler
                Try
                    ' A CreateNew of "1" creates only the method; "2" creates and saves the
                    ' parameter before the method. Any other value creates nothing, yet the output
                    ' is still updated.
                    Select Case lMethodCellOutputStub.CreateNew
                        Case "1"
                            InitAndSaveMethod(lMethodCellOutputStub, lMeVersion)

                        Case "2"
                            Dim lPrVersion As Decimal = InternalSearchPrVersion(lMethodCellOutputStub)
                            InitandSaveParameter(lMethodCellOutputStub, lPrVersion, False)
                            InitAndSaveMethod(lMethodCellOutputStub, lMeVersion)
                    End Select
                Finally
                    RemoveHandler Method.StubSaved, AddressOf lValueListHandler.Handler
                End Try
                UpdateSaveOutput(lMethodCellOutputStub)
            End If
        End Sub

        <Log>
        Private Sub MethodPropertyOutputPropagation(aMethodCell As MethodCellStub, lMethodCellOutputStub As MethodCellOutputStub)
            ' Unlike result propagation, the property path only ever targets the cell's own method
            ' row.
            Dim lRefModel As RndvScMe = Session.Context.RndvScMe.FindFast(Session.Context, aMethodCell.SampleId, aMethodCell.ParameterGroup,
                                                                         aMethodCell.ParameterGroupNode, aMethodCell.Parameter,
                                                                         aMethodCell.ParameterNode, aMethodCell.Method, aMethodCell.MethodNode)

            If lRefModel Is Nothing Then
                Throw New BusinessException(
                    String.Format(GetTranslatedException("MethodNotFound"), aMethodCell.CellShortDescription, aMethodCell.ParameterGroup))
            End If

            ' The value is turned into its unlocalized string form before it is stored.
            Dim lValue = GetUnlocalizedStringValue(aMethodCell, lMethodCellOutputStub)

            Dim lMethodStub As New MethodStub
            Dim lStubList As New List(Of MethodStub)
            CustomMapper.Map(lRefModel, lMethodStub)
            lMethodStub.ModifyFlag = -1

            ' SaveId selects which property is written, with both the string value and ValueF
            ' supplied.
            UpdateMethodProperty(lMethodStub, lMethodCellOutputStub.SaveId, lValue, lMethodCellOutputStub.ValueF)
            lStubList.Add(lMethodStub)

            Dim lSaveResult = Method.Save(lStubList)

            Dim lAggregateExceptions As New List(Of BusinessException)
            ' If any stub stays unsaved, each one's business exception is collected and thrown as
            ' one AggregateException, and UpdateSaveOutput is skipped.
            If Not lSaveResult.IsCompletelySaved Then
                lAggregateExceptions.AddRange(lSaveResult.UnsavedItems.Select(Function(lPaStub) lPaStub.ErrorContainer.BusinessException))
                Throw New AggregateException(lAggregateExceptions)
            End If

            UpdateSaveOutput(lMethodCellOutputStub)
        End Sub

    End Class

End Namespace
