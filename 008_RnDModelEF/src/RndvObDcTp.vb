' Maps a row keyed by OBJECT and DC_TP, with an IS_DEFAULT marker and a navigation to RndvDcTp.
' OBJECT is the typed view of OBJECT_STR: each read converts the text through
' EdmFunctions.ConvertObjectType, and each write stores the enum's description.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports RnDCommon = RnD.Common

Public Class RndvObDcTp : Inherits BaseEntity : Implements IEntity

#Region "EF properties"
    Private _OBJECT_STR As String
    <Obsolete>
    Public Property OBJECT_STR As String
        Get
            Return _OBJECT_STR
        End Get
        Protected Set(value As String)
            _OBJECT_STR = value
        End Set
    End Property
    ''' <summary>
    ''' The key uses the converted value, so it changes whenever OBJECT_STR does.
    ''' </summary>
    <EntityKey(2)>
    Public Property [OBJECT] As ObjectType
        Get
            Return EdmFunctions.ConvertObjectType(OBJECT_STR)
        End Get
        Set(value As ObjectType)
            OBJECT_STR = value.GetDescription
        End Set
    End Property

    <EntityKey(3)>
    Public Property DC_TP As Decimal
    ''' <summary>
    ''' Kept as raw text with no typed conversion, unlike OBJECT.
    ''' </summary>
    Public Property IS_DEFAULT As String

#End Region

#Region "Virtual Properies and Methods redefined form virtual DTO"
    'aplicotion logic properties
    Public Overridable Property RndvDcTp As RndvDcTp
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
#End Region

#Region ".ctor"
#End Region

End Class
