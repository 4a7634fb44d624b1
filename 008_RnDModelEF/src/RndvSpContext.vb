' Maps the context record of an SP version, keyed by SP and SP_VERSION. It holds the MA and
' CONTEXT ids, five Filterable string keys, and navigation properties to RndvMaterial, RndvSp and
' RndvContext.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Partial Public Class RndvSpContext
    Inherits BaseEntity

    <EntityKey(1)> Public Property SP() As Decimal
    <EntityKey(2)> Public Property SP_VERSION() As Decimal
    Public Property MA() As Decimal
    Public Property CONTEXT() As Decimal
    <Filterable> Public Property SP_KEY1() As String
    <Filterable> Public Property SP_KEY2() As String
    <Filterable> Public Property SP_KEY3() As String
    <Filterable> Public Property SP_KEY4() As String
    <Filterable> Public Property SP_KEY5() As String

    ''' <summary>
    ''' These are Overridable so Entity Framework can lazy-load them through proxies.
    ''' </summary>
    Public Overridable Property RndvMaterial() As RndvMaterial
    Public Overridable Property RndvSp() As RndvSp
    Public Overridable Property RndvContext() As RndvContext
    Public Overrides Function ToString() As String

        Return RnDConnection.GetStringFunction(Me)

    End Function
End Class
