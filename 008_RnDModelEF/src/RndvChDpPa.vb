Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

''' <summary>
''' One chart data point of a measured parameter. It is keyed by CH, DATAPOINT_SEQ and MEASURE_SEQ,
''' in the order set by their EntityKey attributes. As an IDeactivatableEntity it has an active
''' state, stored in ACTIVE_STR and exposed through ACTIVE.
''' </summary>
<Attributes.ObjectType(Common.Enums.ObjectType.DataPoint, 5)>
Public Class RndvChDpPa
    Inherits BaseEntity
    Implements IEventRules, Common.IEntity, Common.Interfaces.IDeactivatableEntity

    ''' <summary>
    ''' This field is the only store of the active state. ACTIVE keeps no value of its own and
    ''' converts this text on every read and write.
    ''' </summary>
    Private _ACTIVE_STR As String

    ''' <summary> 
    ''' eOptions_Field_CHARACTER_NORMAL[0] () 
    ''' </summary>
    <EntityKey(1)>
    Public Property CH() As Decimal

    ''' <summary> 
    ''' eOptions_Field_INTEGER_NORMAL[0] () 
    ''' </summary>
    <EntityKey(2)>
    Public Property DATAPOINT_SEQ() As Decimal

    ''' <summary> 
    ''' eOptions_Field_INTEGER_NORMAL[0] () 
    ''' </summary>
    <EntityKey(3)>
    Public Property MEASURE_SEQ() As Decimal

    ''' <summary> 
    ''' eOptions_Field_INTEGER_NORMAL[0] () 
    ''' </summary>
    Public Property SC() As Decimal

    ''' <summary> 
    ''' eOptions_Field_INTEGER_NORMAL[0] () 
    ''' </summary>
    Public Property PG() As Decimal

    ''' <summary> 
    ''' eOptions_Field_INTEGER_NORMAL[0] () 
    ''' </summary>
    Public Property PGNODE() As Decimal

    ''' <summary> 
    ''' eOptions_Field_INTEGER_NORMAL[0] () 
    ''' </summary>
    Public Property PA() As Decimal

    ''' <summary> 
    ''' eOptions_Field_INTEGER_NORMAL[0] () 
    ''' </summary>
    Public Property PANODE() As Decimal

    ''' <summary> 
    ''' eOptions_Field_FLOAT_NORMAL[2] () 
    ''' </summary>
    Public Property X_VALUE_F() As Nullable(Of Decimal)

    ''' <summary> 
    ''' eOptions_Field_NVARCHAR[1] (Nullable, with max length 25) 
    ''' </summary>
    Public Property X_VALUE_S() As String

    ''' <summary> 
    ''' eOptions_Field_DATETIMEOFFSET[100] () 
    ''' </summary>
    Public Property X_VALUE_D() As Nullable(Of DateTimeOffset)

    ''' <summary> 
    ''' eOptions_Field_FLOAT_NORMAL[2] () 
    ''' </summary>
    Public Property DATAPOINT_VALUE_F() As Nullable(Of Double)

    ''' <summary> 
    ''' eOptions_Field_VARCHAR[7] (Nullable, with max length 1024) 
    ''' </summary>
    Public Property DATAPOINT_VALUE_S() As String

    ''' <summary> 
    ''' eOptions_Field_VARCHAR[7] (Nullable, with max length 64) 
    ''' </summary>
    Public Property DATAPOINT_LABEL() As String

    ''' <summary> 
    ''' eOptions_Field_VARCHAR[7] (Nullable, with max length 16) 
    ''' </summary>
    Public Property DATAPOINT_MARKER() As String

    ''' <summary> 
    ''' eOptions_Field_VARCHAR[7] (Nullable, with max length 16) 
    ''' </summary>
    Public Property DATAPOINT_COLOUR() As String

    ''' <summary> 
    ''' eOptions_Field_FLOAT_NORMAL[2] () 
    ''' </summary>
    Public Property Z_VALUE_F() As Nullable(Of Double)

    ''' <summary> 
    ''' eOptions_Field_VARCHAR[7] (Nullable, with max length 1024) 
    ''' </summary>
    Public Property Z_VALUE_S() As String

    ''' <summary> 
    ''' eOptions_Field_CALC_NORMAL[8] (#DPVF-(#SA)) 
    ''' </summary>
    Public Property DATAPOINT_RANGE() As Nullable(Of Double)

    ''' <summary> 
    ''' eOptions_Field_FLOAT_NORMAL[2] () 
    ''' </summary>
    Public Property SQC_AVG() As Nullable(Of Double)

    ''' <summary> 
    ''' eOptions_Field_CALC_NORMAL[8] (#SA-(#SFA)) 
    ''' </summary>
    Public Property SQC_AVG_RANGE() As Nullable(Of Double)

    ''' <summary> 
    ''' eOptions_Field_FLOAT_NORMAL[2] () 
    ''' </summary>
    Public Property SQC_STD_DEV() As Nullable(Of Double)

    ''' <summary> 
    ''' eOptions_Field_CALC_NORMAL[8] (#SSD-(#SFSD)) 
    ''' </summary>
    Public Property SQC_STD_DEV_RANGE() As Nullable(Of Double)

    ''' <summary> 
    ''' eOptions_Field_FLOAT_NORMAL[2] () 
    ''' </summary>
    Public Property SPEC1() As Nullable(Of Double)

    ''' <summary> 
    ''' eOptions_Field_FLOAT_NORMAL[2] () 
    ''' </summary>
    Public Property SPEC2() As Nullable(Of Double)

    ''' <summary> 
    ''' eOptions_Field_FLOAT_NORMAL[2] () 
    ''' </summary>
    Public Property SPEC3() As Nullable(Of Double)

    ''' <summary> 
    ''' eOptions_Field_FLOAT_NORMAL[2] () 
    ''' </summary>
    Public Property SPEC4() As Nullable(Of Double)

    ''' <summary> 
    ''' eOptions_Field_FLOAT_NORMAL[2] () 
    ''' </summary>
    Public Property SPEC5() As Nullable(Of Double)

    ''' <summary> 
    ''' eOptions_Field_FLOAT_NORMAL[2] () 
    ''' </summary>
    Public Property SPEC6() As Nullable(Of Double)

    ''' <summary> 
    ''' eOptions_Field_FLOAT_NORMAL[2] () 
    ''' </summary>
    Public Property SPEC7() As Nullable(Of Double)

    ''' <summary> 
    ''' eOptions_Field_FLOAT_NORMAL[2] () 
    ''' </summary>
    Public Property SPEC8() As Nullable(Of Double)

    ''' <summary> 
    ''' eOptions_Field_FLOAT_NORMAL[2] () 
    ''' </summary>
    Public Property SPEC9() As Nullable(Of Double)

    ''' <summary> 
    ''' eOptions_Field_FLOAT_NORMAL[2] () 
    ''' </summary>
    Public Property SPEC10() As Nullable(Of Double)

    ''' <summary> 
    ''' eOptions_Field_FLOAT_NORMAL[2] () 
    ''' </summary>
    Public Property SPEC11() As Nullable(Of Double)

    ''' <summary> 
    ''' eOptions_Field_FLOAT_NORMAL[2] () 
    ''' </summary>
    Public Property SPEC12() As Nullable(Of Double)

    ''' <summary> 
    ''' eOptions_Field_FLOAT_NORMAL[2] () 
    ''' </summary>
    Public Property SPEC13() As Nullable(Of Double)

    ''' <summary> 
    ''' eOptions_Field_FLOAT_NORMAL[2] () 
    ''' </summary>
    Public Property SPEC14() As Nullable(Of Double)

    ''' <summary> 
    ''' eOptions_Field_FLOAT_NORMAL[2] () 
    ''' </summary>
    Public Property SPEC15() As Nullable(Of Double)

    ''' <summary> 
    ''' eOptions_Field_CHARACTER_NORMAL[0] () 
    ''' </summary>
    Public Property RULE1_VIOLATED() As String

    ''' <summary> 
    ''' eOptions_Field_CHARACTER_NORMAL[0] () 
    ''' </summary>
    Public Property RULE2_VIOLATED() As String

    ''' <summary> 
    ''' eOptions_Field_CHARACTER_NORMAL[0] () 
    ''' </summary>
    Public Property RULE3_VIOLATED() As String

    ''' <summary> 
    ''' eOptions_Field_CHARACTER_NORMAL[0] () 
    ''' </summary>
    Public Property RULE4_VIOLATED() As String

    ''' <summary> 
    ''' eOptions_Field_CHARACTER_NORMAL[0] () 
    ''' </summary>
    Public Property RULE5_VIOLATED() As String

    ''' <summary> 
    ''' eOptions_Field_CHARACTER_NORMAL[0] () 
    ''' </summary>
    Public Property RULE6_VIOLATED() As String

    ''' <summary> 
    ''' eOptions_Field_CHARACTER_NORMAL[0] () 
    ''' </summary>
    Public Property RULE7_VIOLATED() As String

    ''' <summary> 
    ''' eOptions_Field_CHARACTER_NORMAL[0] () 
    ''' </summary>
    <Obsolete>
    Public Property [ACTIVE_STR]() As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(ByVal value As String)
            _ACTIVE_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Typed view of the active state. Setting it replaces ACTIVE_STR with the value's description,
    ''' and reading parses ACTIVE_STR back. A value survives the round trip only if
    ''' ConvertNullableBool accepts the text that GetDescription gives for it.
    ''' </summary>
    Public Property [ACTIVE]() As Common.Enums.NullableBool Implements Common.Interfaces.IDeactivatableEntity.ACTIVE
        Get
            ' The conversion runs on every get, so a change to ACTIVE_STR shows here at once, with
            ' no cached copy to refresh.
            Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(ByVal value As Common.Enums.NullableBool)
            ' ACTIVE_STR has a protected setter, so code outside this class and its subclasses can
            ' change the active state only through this property.
            ACTIVE_STR = value.GetDescription()
        End Set
    End Property

    ''' <summary> 
    ''' eOptions_Field_FLOAT_NORMAL[2] () 
    ''' </summary>
    Public Property SQC_MIN() As Nullable(Of Double)

    ''' <summary> 
    ''' eOptions_Field_FLOAT_NORMAL[2] () 
    ''' </summary>
    Public Property SQC_MAX() As Nullable(Of Double)

    ''' <summary>
    ''' Overridable lets Entity Framework put lazy-loading proxies on RndvCh and RndvScPa. Without
    ''' it they stay Nothing unless the query includes them or they are loaded explicitly.
    ''' </summary>
    Public Overridable Property RndvCh() As RndvCh

    Public Overridable Property RndvScPa() As RndvScPa

    ''' <summary>
    ''' The text form comes from RnDConnection.GetStringFunction, the same call the other entities
    ''' use, so changing it changes every entity's output.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
