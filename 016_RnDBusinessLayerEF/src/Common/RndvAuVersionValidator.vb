' Supplies the RndvAu lookup rule for ObjectVersionValidator. It forwards the session to
' VersionValidatorBase, reports decimal ids as the only supported id kind, and turns such an id
' into a filter on the AU column.
Imports System.Linq.Expressions
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Interfaces

Namespace Common
Partial Public Class ObjectVersionValidator

  Partial Private Class RndvAuVersionValidator

    Inherits VersionValidatorBase(Of RndvAu)


    Public Sub New(ByVal aMSession As ISession(Of RnDConnection))
      MyBase.New(aMSession)
    End Sub


    Protected Overrides ReadOnly Property StringBasedIdIsSupported As Boolean
      Get
        Return False
      End Get
    End Property


    ''' <summary>
    ''' This is the only one of the three id-kind flags that returns True.
    ''' </summary>
    Protected Overrides ReadOnly Property DecimalBasedIdIsSupported As Boolean
      Get
        Return True
      End Get
    End Property


    Protected Overrides ReadOnly Property ContextBasedIdIsSupported As Boolean
      Get
        Return False
      End Get
    End Property


    Protected Overrides Function GenerateIdBasedSearchCriteria(ByVal aId As Decimal, ByVal aContextId As Decimal, ByVal aContextKey1 As String, ByVal aContextKey2 As String, ByVal aContextKey3 As String, ByVal aContextKey4 As String, ByVal aContextKey5 As String) As Expressions.Expression(Of Func(Of RndvAu, Boolean))

      Throw New NotImplementedException()

    End Function


    Protected Overrides Function GenerateIdBasedSearchCriteria(ByVal aId As Decimal) As Expressions.Expression(Of Func(Of RndvAu, Boolean))

      ' The filter is an expression tree, not a delegate, so a LINQ provider can translate it into
      ' a query. The captured aId is compared for equality: aId = 42 matches records whose AU is
      ' 42.
      Return Function(x) x.AU = aId

    End Function


  End Class

End Class
End Namespace
