' Holds a parameter profile with its version, a context with five string keys, a delay given as an
' amount plus a DelayUnit, and a ThreeState inherit-attributes setting.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums

Namespace Stubs
    Public Class ParameterProfileStub
        Implements IBaseStub

        ''' <summary>
        ''' The Friend constructor lets only code in this assembly create instances.
        ''' </summary>
        Friend Sub New()
        End Sub

        Property ParameterProfile As Decimal
        Property ParameterProfileVersion As Decimal
        Property Context As Decimal
        Property ContextKey1() As String
        Property ContextKey2() As String
        Property ContextKey3() As String
        Property ContextKey4() As String
        Property ContextKey5() As String
        Property Delay As Decimal
        Property DelayUnit As DelayUnit
        Property InheritAttributes As ThreeState

    End Class
End Namespace
