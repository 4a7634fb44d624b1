' Models one entity keyed by UP, VERSION and TK, with an enabled flag kept as text in
' IS_ENABLED_STR. The flag is exposed as a NullableBool through IS_ENABLED, which converts on
' every read and write.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

Public Class RndvUpTk
    Inherits BaseEntity
    Implements IEntity

    Private _IS_ENABLED_STR As String

    <EntityKey(1)> _
    Public Property UP() As Decimal
    <EntityKey(2)> _
    Public Property VERSION() As Decimal
    <EntityKey(3)> _
    Public Property TK() As Decimal
    <Obsolete()> _
    Public Property IS_ENABLED_STR() As String
        Get
            Return _IS_ENABLED_STR
        End Get
        Protected Set(ByVal value As String)
            _IS_ENABLED_STR = value
        End Set
    End Property
    Public Property IS_ENABLED() As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(Me.IS_ENABLED_STR)
        End Get
        Set(ByVal value As NullableBool)
            Me.IS_ENABLED_STR = value.GetDescription()
        End Set
    End Property
    ''' <summary>
    ''' Overridable so Entity Framework can substitute a lazy-loading proxy for the parent RndvUp.
    ''' </summary>
    Public Overridable Property RndvUp() As RndvUp

    Public Overrides Function ToString() As String
        Return Me.GetStringFunction()
    End Function
End Class
