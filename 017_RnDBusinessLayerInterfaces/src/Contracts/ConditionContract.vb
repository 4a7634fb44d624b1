Imports System.Runtime.CompilerServices
Imports System.ServiceModel
Imports System.ServiceModel.Web
Imports RnD.BusinessLayer.Interfaces.Condition
Imports RnD.BusinessLayer.Interfaces.Model
Namespace Contracts
    ''' <summary>
    ''' Keeps the two ICondition signatures checked by the compiler. Both members throw
    ''' NotSupportedException if ever called.
    ''' </summary>
    Public MustInherit Class ConditionContract
        Implements ICondition

        ''' <summary>
        ''' GetConditions is bound to ICondition by its Implements clause and returns IQueryable(Of
        ''' ConditionDTO), so an implementation hands back a composable query rather than a
        ''' materialised list.
        ''' </summary>
        Public Function GetConditions() As IQueryable(Of ConditionDTO) Implements ICondition.GetConditions
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' InsertCondition takes a ConditionSetConditionDTO and returns a Decimal; if ICondition
        ''' changes either type, this Implements clause stops compiling.
        ''' </summary>
        Public Function InsertCondition(aCnCs As ConditionSetConditionDTO) As Decimal Implements ICondition.InsertCondition
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function
    End Class
End Namespace
