' Supplies the RndvScht lookup rule for ObjectVersionValidator. The constructor hands the session
' to VersionValidatorBase, and the three support flags mark decimal ids as the only accepted kind.
' The single-decimal GenerateIdBasedSearchCriteria overload converts such an id into an equality
' filter on the SCHT column.
Imports System.Linq.Expressions
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Interfaces

Namespace Common
Partial Public Class ObjectVersionValidator

  Private Class RndvSchtVersionValidator

    Inherits VersionValidatorBase(Of RndvScht)


    ''' <summary>
    ''' The session is forwarded untouched to the base class.
    ''' </summary>
    Public Sub New(ByVal aMSession As ISession(Of RnDConnection))
      MyBase.New(aMSession)
    End Sub


    Protected Overrides ReadOnly Property StringBasedIdIsSupported As Boolean
      Get
        Return False
      End Get
    End Property


    ''' <summary>
    ''' Of the string, decimal and context flags, only this one is True.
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


    Protected Overrides Function GenerateIdBasedSearchCriteria(ByVal aId As Decimal, ByVal aContextId As Decimal, ByVal aContextKey1 As String, ByVal aContextKey2 As String, ByVal aContextKey3 As String, ByVal aContextKey4 As String, ByVal aContextKey5 As String) As Expressions.Expression(Of Func(Of RndvScht, Boolean))

      Throw New NotImplementedException()

    End Function


    Protected Overrides Function GenerateIdBasedSearchCriteria(ByVal aId As Decimal) As Expressions.Expression(Of Func(Of RndvScht, Boolean))

      ' Because aId is captured inside an expression tree rather than a compiled delegate, a LINQ
      ' provider can translate it into the query. For example, aId = 15 produces a filter matching
      ' records whose SCHT is 15.
      Return Function(x) x.SCHT = aId

    End Function


    Protected Overrides Function GenerateIdBasedSearchCriteria(ByVal aId As Decimal?) As Expressions.Expression(Of Func(Of RndvScht, Boolean))

      Throw New NotImplementedException()

    End Function


    Protected Overrides Function GenerateIdBasedSearchCriteria(ByVal aId As Decimal, ByVal aContextId As Decimal) As Expressions.Expression(Of Func(Of RndvScht, Boolean))

      Throw New NotImplementedException()

    End Function


  End Class

End Class
End Namespace
