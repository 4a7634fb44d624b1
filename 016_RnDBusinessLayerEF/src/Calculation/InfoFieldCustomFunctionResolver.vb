' Evaluates a named custom function for a calculated info field and wraps its result as a value
' type. EvaluateCustomFunction builds a customization object for the info card on first use, from
' the parent and the card DTO. It then resolves the function by name from the session and passes
' it to ExecuteNumericCustomFunction or ExecuteStringCustomFunction, depending on which interface
' the function implements. Both helpers turn a failure inside the function into a
' BusinessException and turn a missing result into EmptyValue.Instance. The card object is cached
' per resolver, so every evaluation through one instance works on the same card and fields.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common
Imports RnD.Model
Imports RnD.Model.BaseTypes
Imports RnD.Common.Interfaces
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.CustomFunctions
Imports RnD.Model.EF
Imports RnD.Logger
Imports RnD.CustomFunctionTypes
Imports RnD.BusinessLayer.Interfaces.Formulas

Namespace Calculation
    Public Class InfoFieldCustomFunctionResolver
        Inherits BusinessObject
        Implements IInfoFieldCustomFunctionResolver

        Private Shared ReadOnly Log As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(InfoFieldCustomFunctionResolver))

        ''' <summary>
        ''' The parent and the DTO are fixed at construction and are the only inputs used to build
        ''' the card customization object.
        ''' </summary>
        Private ReadOnly mInfoCardParent As RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfoCards
        Private ReadOnly mInfoCardDTO As InfoCardFullDTO
        ''' <summary>
        ''' InfoCardCustomizationObject fills this lazily, so it stays Nothing until the first
        ''' evaluation.
        ''' </summary>
        Private mInfoCardCustomizationObject As IInfoCard = Nothing

        ''' <summary>
        ''' On the first read, builds the card from the parent's customization object and the DTO;
        ''' later reads return that same instance.
        ''' </summary>
        Private ReadOnly Property InfoCardCustomizationObject As IInfoCard
            Get
                If mInfoCardCustomizationObject Is Nothing Then
                    Dim lParentCustomizationObject As ICustomizationObject = Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(mInfoCardParent)
                    mInfoCardCustomizationObject = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInfoCardInstance(mInfoCardDTO, lParentCustomizationObject)
                    ' Data layer synchronization is switched off on the card and on every info
                    ' field the card holds when built. Both DirectCasts require these objects to
                    ' implement ISynchronizable.
                    DirectCast(mInfoCardCustomizationObject, ISynchronizable).DataLayerSyncronizationEnabled = False
                    For Each infoField As RnD.Model.IInfoField In mInfoCardCustomizationObject.InfoFields
                        DirectCast(infoField, ISynchronizable).DataLayerSyncronizationEnabled = False
                    Next
                End If
                Return mInfoCardCustomizationObject
            End Get
        End Property

        Friend Sub New(aSession As ISession(Of RnD.Model.EF.RnDConnection), aInfoCardParent As RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfoCards, aInfoCardDTO As InfoCardFullDTO)
            MyBase.New(aSession)
            mInfoCardParent = aInfoCardParent
            mInfoCardDTO = aInfoCardDTO
        End Sub

        ''' <summary>
        ''' Throws a BusinessException when no IInfoFieldCustomCalculation is registered under the
        ''' name. A function that implements neither the numeric nor the string interface yields
        ''' EmptyValue.Instance. The info field for aCalculatedCellDTO is bound to the cached card
        ''' before the lookup, so the card is built even when the name is unknown.
        ''' </summary>
        <LogMethodAsDebug>
        Friend Function EvaluateCustomFunction(lFunctionName As String, lArgumets As List(Of Object), aCalculatedCellDTO As BaseDTO) As IValueType Implements IInfoFieldCustomFunctionResolver.EvaluateCustomFunction
            Dim lEmptyValue As IValueType = EmptyValue.Instance

            Dim lInfoField As IInfoField = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInfoFieldInstance(aCalculatedCellDTO, InfoCardCustomizationObject)
            Dim lBaseCustomFunction = Session.CustomFunctionResolver.GetCustomFunction(Of IInfoFieldCustomCalculation)(lFunctionName)
            If lBaseCustomFunction Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("NoCustomFunction"), lFunctionName))
            Else
                ' The numeric check comes first, so a function that implements both interfaces
                ' runs as numeric.
                If TypeOf (lBaseCustomFunction) Is INumericInfoFieldCustomCalculationFuncion Then
                    lEmptyValue = ExecuteNumericCustomFunction(lBaseCustomFunction, lArgumets, InfoCardCustomizationObject, lInfoField)
                ElseIf TypeOf (lBaseCustomFunction) Is IStringInfoFieldCustomCalculationFuncion Then
                    lEmptyValue = ExecuteStringCustomFunction(lBaseCustomFunction, lArgumets, InfoCardCustomizationObject, lInfoField)
                End If
            End If
            Return lEmptyValue
        End Function

        ''' <summary>
        ''' Runs a numeric function against the card and field. For example, a result of 2.5 becomes
        ''' NumericValue(2.5), and Nothing becomes EmptyValue.Instance.
        ''' </summary>
        Private Function ExecuteNumericCustomFunction(lBaseCustomFunction As IInfoFieldCustomCalculation, aArguments As List(Of Object), aInfoCard As IInfoCard, aInfoField As IInfoField) As IValueType
            Dim lEmptyValue As IValueType

            Dim lResult As Double? = Nothing
            ' This implicit narrowing conversion relies on the caller's TypeOf check; without it,
            ' the conversion raises InvalidCastException.
            Dim lNumericCustomFunction As INumericInfoFieldCustomCalculationFuncion = lBaseCustomFunction
            Try
                lResult = lNumericCustomFunction.Execute(aArguments, aInfoCard, aInfoField)
            Catch ex As Exception
                ' The original exception goes only to the log. The thrown BusinessException
                ' carries just the translated message, which names the function's ShortDescription
                ' and the interface.
                Dim lMessage As String = String.Format(GetTranslatedException("CustomFunctionInvocationFailed"), lBaseCustomFunction.ShortDescription, GetType(INumericInfoFieldCustomCalculationFuncion).Name)
                Log.Error(lMessage, ex)
                Throw New BusinessException(lMessage)
            End Try

            If lResult Is Nothing Then
                lEmptyValue = EmptyValue.Instance
            Else
                lEmptyValue = New NumericValue(lResult)
            End If

            Return lEmptyValue
        End Function

        ''' <summary>
        ''' Follows the same flow as the numeric case, but for String results.
        ''' </summary>
        Private Function ExecuteStringCustomFunction(lBaseCustomFunction As IInfoFieldCustomCalculation, aArguments As List(Of Object), aInfoCard As IInfoCard, aInfoField As IInfoField) As IValueType
            Dim lEmptyValue As IValueType

            Dim lResult As String = Nothing
            Dim lTextCustomFunction As IStringInfoFieldCustomCalculationFuncion = lBaseCustomFunction
            Try
                lResult = lTextCustomFunction.Execute(aArguments, aInfoCard, aInfoField)
            Catch ex As Exception
                Dim lMessage As String = String.Format(GetTranslatedException("CustomFunctionInvocationFailed"), lBaseCustomFunction.ShortDescription, GetType(IStringInfoFieldCustomCalculationFuncion).Name)
                Log.Error(lMessage, ex)
                Throw New BusinessException(lMessage)
            End Try

            ' Both Nothing and "" become EmptyValue.Instance, while "abc" becomes
            ' StringValue("abc").
            If String.IsNullOrEmpty(lResult) Then
                lEmptyValue = EmptyValue.Instance
            Else
                lEmptyValue = New StringValue(lResult)
            End If

            Return lEmptyValue
        End Function
    End Class
End Namespace
