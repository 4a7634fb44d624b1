' Maps a row keyed by US, APPLIC, FEATURE and TOPIC, with descriptions, plus one flag. The flag is
' stored as the raw string FA_STR and exposed as the typed FA. FA parses that string through
' EdmFunctions on every read and writes the enum's description back on every set.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports RnDCommon = RnD.Common

Public Class RndvMyFaList : Inherits BaseEntity : Implements IEntity

#Region "EF properties"
    <EntityKey(1)>
    Public Property US As Decimal
    <EntityKey(2)>
    Public Property APPLIC As String
    Public Property DESCRIPTION As String
    <EntityKey(4)>
    Public Property FEATURE As String
    Public Property FEATURE_DESCRIPTION As String
    <EntityKey(6)>
    Public Property TOPIC As String
    Public Property TOPIC_DESCRIPTION As String

    Private _FA_STR As String
    ''' <summary>
    ''' The setter is Protected, so outside code can change the stored text only through FA.
    ''' </summary>
    <Obsolete>
    Public Property FA_STR As String
        Get
            Return _FA_STR
        End Get
        Protected Set(value As String)
            _FA_STR = value
        End Set
    End Property
    Public Property FA As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(FA_STR)
        End Get
        Set(value As NullableBool)
            FA_STR = value.GetDescription
        End Set
    End Property

#End Region

#Region "Virtual Properies and Methods redefined form virtual DTO"
    'aplicotion logic properties
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
#End Region

#Region ".ctor"
#End Region

End Class
