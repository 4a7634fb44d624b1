' Supplies the RndvWfTp lookup rule for ObjectVersionValidator. The constructor forwards the
' session to VersionValidatorBase, and three flags report plain decimal ids as the supported kind.
' The single-decimal GenerateIdBasedSearchCriteria overload builds an equality filter on the WF_TP
' column from such an id.
Imports System.Linq.Expressions
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Interfaces

Namespace Common
Partial Public Class ObjectVersionValidator

  Private Class RndvWfTpVersionValidator

    Inherits VersionValidatorBase(Of RndvWfTp)


    ''' <summary>
    ''' The session goes to the base constructor as is.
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
    ''' This flag is True while the string and context flags are False, so decimal ids are the sole
    ''' supported form.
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


    Protected Overrides Function GenerateIdBasedSearchCriteria(ByVal aId As Decimal, ByVal aContextId As Decimal, ByVal aContextKey1 As String, ByVal aContextKey2 As String, ByVal aContextKey3 As String, ByVal aContextKey4 As String, ByVal aContextKey5 As String) As Expressions.Expression(Of Func(Of RndvWfTp, Boolean))

      Throw New NotImplementedException()

    End Function


    Protected Overrides Function GenerateIdBasedSearchCriteria(ByVal aId As Decimal) As Expressions.Expression(Of Func(Of RndvWfTp, Boolean))

      ' Built as an expression tree so the equality test can be translated into the query. With
      ' aId = 5, the filter matches records whose WF_TP equals 5.
      Return Function(x) x.WF_TP = aId

    End Function


    Protected Overrides Function GenerateIdBasedSearchCriteria(ByVal aId As Decimal?) As Expressions.Expression(Of Func(Of RndvWfTp, Boolean))

      Throw New NotImplementedException()

    End Function


    Protected Overrides Function GenerateIdBasedSearchCriteria(ByVal aId As Decimal, ByVal aContextId As Decimal) As Expressions.Expression(Of Func(Of RndvWfTp, Boolean))

      Throw New NotImplementedException()

    End Function


  End Class

End Class
End Namespace
