' Supplies the RequestTemplateRecord lookup rule for ObjectVersionValidator, in the same shape as
' the sibling validators. The constructor forwards the session to VersionValidatorBase, and three
' flags declare plain decimal ids as the supported kind. The single-decimal
' GenerateIdBasedSearchCriteria overload turns such an id into an equality filter on the RT
' column.
Imports System.Linq.Expressions
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Interfaces

Namespace Common
Partial Public Class ObjectVersionValidator

  Private Class RndvRtVersionValidator

    Inherits VersionValidatorBase(Of RequestTemplateRecord)


    ''' <summary>
    ''' The session is passed to the base constructor unchanged.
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
    ''' This flag is True while the string and context flags are False, so a lone decimal is the
    ''' only supported id form.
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


    Protected Overrides Function GenerateIdBasedSearchCriteria(ByVal aId As Decimal, ByVal aContextId As Decimal, ByVal aContextKey1 As String, ByVal aContextKey2 As String, ByVal aContextKey3 As String, ByVal aContextKey4 As String, ByVal aContextKey5 As String) As Expressions.Expression(Of Func(Of RequestTemplateRecord, Boolean))

      Throw New NotImplementedException()

    End Function


    Protected Overrides Function GenerateIdBasedSearchCriteria(ByVal aId As Decimal) As Expressions.Expression(Of Func(Of RequestTemplateRecord, Boolean))

      ' Returning an expression tree lets the comparison be translated into the query instead of
      ' running in memory. With aId = 7, the filter matches records whose RT equals 7.
      Return Function(x) x.RT = aId

    End Function


    Protected Overrides Function GenerateIdBasedSearchCriteria(ByVal aId As Decimal?) As Expressions.Expression(Of Func(Of RequestTemplateRecord, Boolean))

      Throw New NotImplementedException()

    End Function


    Protected Overrides Function GenerateIdBasedSearchCriteria(ByVal aId As Decimal, ByVal aContextId As Decimal) As Expressions.Expression(Of Func(Of RequestTemplateRecord, Boolean))

      Throw New NotImplementedException()

    End Function


  End Class

End Class
End Namespace
