' Maps a row keyed by US, TK_TP, TK, VERSION, SEQ, COL_ID and VALUE_LIST_TP that holds one
' column's display and entry settings. Seven settings follow one pattern. An Obsolete raw string
' property with a Protected setter holds the stored text. A typed companion converts that text
' through an EdmFunctions function on each read and stores the enum's GetDescription text on each
' write. The typed properties keep no state of their own, so both views always reflect the same
' backing field.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports RnDCommon = RnD.Common

Public Class RndvMyTkList : Inherits BaseEntity : Implements IEntity

#Region "EF properties"
    <EntityKey(1)>
    Public Property US As Decimal
    <EntityKey(2)>
    Public Property TK_TP As String
    <EntityKey(3)>
    Public Property TK As Decimal
    <EntityKey(4)>
    Public Property VERSION As Decimal
    <EntityKey(5)>
    Public Property SEQ As Decimal
    Public Property ORDER_NR As Decimal
    Public Property DESCRIPTION As String
    Public Property SHORT_DESC As String
    <EntityKey(9)>
    Public Property COL_ID As String
    Public Property COL_TP As String
    Public Property DSP_TITLE As String

    Private _DSP_TP_STR As String
    ''' <summary>
    ''' Backing text for DSP_TP; the Protected setter leaves DSP_TP as the only public way to change
    ''' it.
    ''' </summary>
    <Obsolete>
    Public Property DSP_TP_STR As String
        Get
            Return _DSP_TP_STR
        End Get
        Protected Set(value As String)
            _DSP_TP_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Each read parses DSP_TP_STR anew, so a value written here is read back as the parse of its
    ''' own description.
    ''' </summary>
    Public Property DSP_TP As DisplayType
        Get
            Return EdmFunctions.ConvertDisplayType(DSP_TP_STR)
        End Get
        Set(value As DisplayType)
            DSP_TP_STR = value.GetDescription
        End Set
    End Property

    Public Property OPERAT As String
    Public Property DEF_VAL As String
    Private _HIDDEN_STR As String
    <Obsolete>
    Public Property HIDDEN_STR As String
        Get
            Return _HIDDEN_STR
        End Get
        Protected Set(value As String)
            _HIDDEN_STR = value
        End Set
    End Property
    ''' <summary>
    ''' HIDDEN, MANDATORY, IS_PROTECTED and IS_PERSONAL_TASK all use ThreeState with
    ''' ConvertThreeState, so identical stored text yields the same value in each.
    ''' </summary>
    Public Property HIDDEN As ThreeState
        Get
            Return EdmFunctions.ConvertThreeState(HIDDEN_STR)
        End Get
        Set(value As ThreeState)
            HIDDEN_STR = value.GetDescription
        End Set
    End Property

    Public Property COL_ASC As String

    Private _VALUE_LIST_TP_STR As String
    <Obsolete>
    Public Property VALUE_LIST_TP_STR As String
        Get
            Return _VALUE_LIST_TP_STR
        End Get
        Protected Set(value As String)
            _VALUE_LIST_TP_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other typed settings, this one is part of the key, and its key value is computed
    ''' from VALUE_LIST_TP_STR. Writing through this setter therefore changes the entity's identity.
    ''' </summary>
    <EntityKey(20)>
    Public Property VALUE_LIST_TP As ValueListType
        Get
            Return EdmFunctions.ConvertValueListType(VALUE_LIST_TP_STR)
        End Get
        Set(value As ValueListType)
            VALUE_LIST_TP_STR = value.GetDescription
        End Set
    End Property

    Private _MANDATORY_STR As String
    <Obsolete>
    Public Property MANDATORY_STR As String
        Get
            Return _MANDATORY_STR
        End Get
        Protected Set(value As String)
            _MANDATORY_STR = value
        End Set
    End Property
    Public Property MANDATORY As ThreeState
        Get
            Return EdmFunctions.ConvertThreeState(MANDATORY_STR)
        End Get
        Set(value As ThreeState)
            MANDATORY_STR = value.GetDescription
        End Set
    End Property


    Private _IS_PROTECTED_STR As String
    <Obsolete>
    Public Property IS_PROTECTED_STR As String
        Get
            Return _IS_PROTECTED_STR
        End Get
        Protected Set(value As String)
            _IS_PROTECTED_STR = value
        End Set
    End Property
    Public Property IS_PROTECTED As ThreeState
        Get
            Return EdmFunctions.ConvertThreeState(IS_PROTECTED_STR)
        End Get
        Set(value As ThreeState)
            IS_PROTECTED_STR = value.GetDescription
        End Set
    End Property
    Public Property OPERAT_PROTECT As String

    ''' <summary>
    ''' DSP_LEN may be absent, while MIN_NR_CHAR is non-nullable and defaults to zero.
    ''' </summary>
    Public Property DSP_LEN As Decimal?
    Public Property MIN_NR_CHAR As Decimal
    Public Property SQLTEXT As String
    Private _USE_MULTI_LANG_STR As String
    <Obsolete>
    Public Property USE_MULTI_LANG_STR As String
        Get
            Return _USE_MULTI_LANG_STR
        End Get
        Protected Set(value As String)
            _USE_MULTI_LANG_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Uses NullableBool rather than ThreeState, so it converts through ConvertNullableBool.
    ''' </summary>
    Public Property USE_MULTI_LANG As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(USE_MULTI_LANG_STR)
        End Get
        Set(value As NullableBool)
            USE_MULTI_LANG_STR = value.GetDescription
        End Set
    End Property
    Private _IS_PERSONAL_TASK_STR As String
    <Obsolete>
    Public Property IS_PERSONAL_TASK_STR As String
        Get
            Return _IS_PERSONAL_TASK_STR
        End Get
        Protected Set(value As String)
            _IS_PERSONAL_TASK_STR = value
        End Set
    End Property
    Public Property IS_PERSONAL_TASK As ThreeState
        Get
            Return EdmFunctions.ConvertThreeState(IS_PERSONAL_TASK_STR)
        End Get
        Set(value As ThreeState)
            IS_PERSONAL_TASK_STR = value.GetDescription
        End Set
    End Property

#End Region

#Region "Virtual Properies and Methods redefined form virtual DTO"
    'aplicotion logic properties
    Public Overrides Function ToString() As String
        ' The text form comes from RnDConnection.GetStringFunction, as in the sibling entities.
        Return RnDConnection.GetStringFunction(Me)
    End Function
#End Region

#Region ".ctor"

#End Region
End Class
