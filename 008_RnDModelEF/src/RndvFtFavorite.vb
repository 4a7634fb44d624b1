' Maps a favorite row keyed by RT, RT_VERSION and UNIQUE_ID, linked to its RndvRt entity through a
' navigation property. Two flags are stored as strings but read as NullableBool. Each typed
' property writes the enum's description into its string twin and converts that string back on
' read, so both views share one stored value.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

Public Class RndvFtFavorite
    Inherits BaseEntity
    Implements IEntity,
               IHasSequence

#Region "Properties"

    <EntityKey(1)>
    Public Property RT As Decimal

    <EntityKey(2)>
    Public Property RT_VERSION As Decimal

    <EntityKey(3)>
    Public Property UNIQUE_ID As Decimal

    Public Property MAT As Decimal

    Public Property ITEM As String

    Public Property TYPE As String

    Public Property TITLE As String

    Public Property FIELD_TITLE As String

    Public Property KEY As String

    Private _AS_GAUGER_STR As String

    ''' <summary>
    ''' The Protected setter means outside code can only change the stored text through AS_GAUGER,
    ''' and Obsolete flags direct use with a build warning.
    ''' </summary>
    <Obsolete>
    Public Property AS_GAUGER_STR As String
        Protected Set(ASGAUGER As String)
            _AS_GAUGER_STR = ASGAUGER
        End Set
        Get
            Return _AS_GAUGER_STR
        End Get
    End Property

    Public Property AS_GAUGER As NullableBool
        Set(value As NullableBool)
            AS_GAUGER_STR = value.GetDescription
        End Set
        Get
            ' EdmFunctions.ConvertNullableBool does the conversion, so the result depends only on
            ' the stored description text.
            Return EdmFunctions.ConvertNullableBool(AS_GAUGER_STR)
        End Get
    End Property
    Public Property MIN As Decimal?

    Public Property MAX As Decimal?

    Private _IS_ALWAYS_SELECTED_STR As String

    <Obsolete>
    Public Property IS_ALWAYS_SELECTED_STR As String
        Protected Set(IsAlwaysSelected As String)
            _IS_ALWAYS_SELECTED_STR = IsAlwaysSelected
        End Set
        Get
            Return _IS_ALWAYS_SELECTED_STR
        End Get
    End Property

    Public Property IS_ALWAYS_SELECTED As NullableBool
        Set(value As NullableBool)
            ' This uses the same round trip as AS_GAUGER: the description is stored, and the
            ' getter converts it back.
            IS_ALWAYS_SELECTED_STR = value.GetDescription
        End Set
        Get
            Return EdmFunctions.ConvertNullableBool(IS_ALWAYS_SELECTED_STR)
        End Get
    End Property

    ''' <summary>
    ''' Overridable lets Entity Framework supply a proxy that can load the related RndvRt.
    ''' </summary>
    Public Overridable Property RndvRt As RndvRt

#End Region

#Region "Functions"

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region

End Class
