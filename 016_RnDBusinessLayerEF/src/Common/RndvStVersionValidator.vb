' Supplies the SampleTypeRecord lookup rule for ObjectVersionValidator by overriding the
' GenerateIdBasedSearchCriteria overloads of VersionValidatorBase. The single-decimal form turns
' an id into an equality filter on the ST column.
Imports System.Linq.Expressions
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Interfaces

Namespace Common
Partial Public Class ObjectVersionValidator

  Partial Private Class RndvStVersionValidator

    Inherits VersionValidatorBase(Of SampleTypeRecord)


    Protected Overrides Function GenerateIdBasedSearchCriteria(ByVal aId As Decimal, ByVal aContextId As Decimal, ByVal aContextKey1 As String, ByVal aContextKey2 As String, ByVal aContextKey3 As String, ByVal aContextKey4 As String, ByVal aContextKey5 As String) As Expressions.Expression(Of Func(Of SampleTypeRecord, Boolean))

      Throw New NotImplementedException()

    End Function


    Protected Overrides Function GenerateIdBasedSearchCriteria(ByVal aId As Decimal) As Expressions.Expression(Of Func(Of SampleTypeRecord, Boolean))

      ' The filter is kept as an expression tree so a LINQ provider can translate it. The captured
      ' aId is compared for equality, so aId = 3 matches records whose ST is 3.
      Return Function(x) x.ST = aId

    End Function


    Protected Overrides Function GenerateIdBasedSearchCriteria(ByVal aId As Decimal?) As Expressions.Expression(Of Func(Of SampleTypeRecord, Boolean))

      Throw New NotImplementedException()

    End Function


    Protected Overrides Function GenerateIdBasedSearchCriteria(ByVal aId As Decimal, ByVal aContextId As Decimal) As Expressions.Expression(Of Func(Of SampleTypeRecord, Boolean))

      Throw New NotImplementedException()

    End Function


  End Class

End Class
End Namespace
