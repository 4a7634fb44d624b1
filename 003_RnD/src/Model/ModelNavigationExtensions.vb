Imports System.Runtime.CompilerServices
Imports RnD.Model.BaseTypes

Namespace Model
    ''' <summary>
    ''' Finds a child of a customization object by its key and node number (one parent can hold the
    ''' same card, field, group, parameter or method more than once); Nothing when there is none.
    ''' </summary>
    Public Module ModelNavigationExtensions

        <Extension>
        Public Function GetInfoCard(aParent As IHasInfoCards, aInfoCardId As Decimal?, aNodeNumber As Decimal?) As IInfoCard
            Return aParent.InfoCards.FirstOrDefault(Function(x) Nullable.Equals(x.ID, aInfoCardId) AndAlso Nullable.Equals(x.NodeNumber, aNodeNumber))
        End Function

        ''' <summary>
        ''' An enquiry holds its info cards like any IHasInfoCards parent.
        ''' </summary>
        <Extension>
        Public Function GetInfoCard(aEnquiry As IEnquiry, aInfoCardId As Decimal?, aNodeNumber As Decimal?) As IInfoCard
            Return aEnquiry.InfoCards.FirstOrDefault(Function(x) Nullable.Equals(x.ID, aInfoCardId) AndAlso Nullable.Equals(x.NodeNumber, aNodeNumber))
        End Function

        <Extension>
        Public Function GetInfoField(aInfoCard As IInfoCard, aInfoFieldId As Decimal?, aNodeNumber As Decimal?) As IInfoField
            Return aInfoCard.InfoFields.FirstOrDefault(Function(x) Nullable.Equals(x.ID, aInfoFieldId) AndAlso Nullable.Equals(x.InfoFieldNodeNumber, aNodeNumber))
        End Function

        <Extension>
        Public Function GetParameterGroup(aSample As ISample, aParameterGroupId As Decimal?, aNodeNumber As Decimal?) As IParameterGroup
            Return aSample.ParameterGroups.FirstOrDefault(Function(x) Nullable.Equals(x.ParameterGroup, aParameterGroupId) AndAlso Nullable.Equals(x.ParameterGroupNode, aNodeNumber))
        End Function

        <Extension>
        Public Function GetParameter(aParameterGroup As IParameterGroup, aParameterId As Decimal?, aNodeNumber As Decimal?) As IParameter
            Return aParameterGroup.Parameters.FirstOrDefault(Function(x) Nullable.Equals(x.Parameter, aParameterId) AndAlso Nullable.Equals(x.ParameterNode, aNodeNumber))
        End Function

        <Extension>
        Public Function GetMethod(aParameter As IParameter, aMethodId As Decimal?, aNodeNumber As Decimal?) As IMethod
            Return aParameter.Methods.FirstOrDefault(Function(x) Nullable.Equals(x.Method, aMethodId) AndAlso Nullable.Equals(x.MethodNode, aNodeNumber))
        End Function

    End Module
End Namespace
