' Declares entity classes that each inherit BaseEntity, implement IEventRules and IEntity, and
' mark their key properties with numbered EntityKey attributes. Apart from property storage, the
' only logic is that each class overrides ToString to pass itself to
' RnDConnection.GetStringFunction, so text output is decided in one place. RndvSchEvTestPlan keeps
' its enumerated values as strings and exposes them through typed enum properties that convert on
' every read and write. RndvScIiSpreadSheet also implements ISpreadSheetEntityLink, linking its
' key to a RndvSpreadSheetOp and a RndvScIi.
Imports RnD.Common.Enums
Imports RnD.Model.EF.Enums

''' <summary>
''' RndvRScPaSpb and RndvRScPaSpc have identical member lists but are separate types, so a column
''' change made to one is not picked up by the other.
''' </summary>
Public Class RndvRScPaSpb
    Inherits BaseEntity
    Implements RnD.Common.Interfaces.IEventRules
    Implements RnD.Common.IEntity

#Enable Warning
    Public Sub New()
    End Sub


    ''' <summary>
    ''' The six properties tagged EntityKey 1 through 6 together form the key, so two instances that
    ''' differ in any one of them are different keys.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property SC() As Decimal
    <Attributes.EntityKey(2)>
    Public Property PG() As Decimal
    <Attributes.EntityKey(3)>
    Public Property PGNODE() As Decimal
    <Attributes.EntityKey(4)>
    Public Property PA() As Decimal
    <Attributes.EntityKey(5)>
    Public Property PANODE() As Decimal
    <Attributes.EntityKey(6)>
    Public Property REANALYSIS() As Decimal
    ''' <summary>
    ''' Limit, spec, deviation and target values are nullable, so a missing value is Nothing rather
    ''' than zero. REL_LOW_DEV and REL_HIGH_DEV are held as text rather than numbers.
    ''' </summary>
    Public Property LOW_LIMIT() As Double?
    Public Property HIGH_LIMIT() As Double?
    Public Property LOW_SPEC() As Double?
    Public Property HIGH_SPEC() As Double?
    Public Property LOW_DEV() As Double?
    Public Property REL_LOW_DEV() As String
    Public Property TARGET() As Double?
    Public Property HIGH_DEV() As Double?
    Public Property REL_HIGH_DEV() As String

    ''' <summary>
    ''' Formatting is delegated by passing the whole instance to RnDConnection.GetStringFunction.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

Public Class RndvRScPaSpc
    Inherits BaseEntity
    Implements RnD.Common.Interfaces.IEventRules
    Implements RnD.Common.IEntity

#Enable Warning
    Public Sub New()
    End Sub


    <Attributes.EntityKey(1)>
    Public Property SC() As Decimal
    <Attributes.EntityKey(2)>
    Public Property PG() As Decimal
    <Attributes.EntityKey(3)>
    Public Property PGNODE() As Decimal
    <Attributes.EntityKey(4)>
    Public Property PA() As Decimal
    <Attributes.EntityKey(5)>
    Public Property PANODE() As Decimal
    <Attributes.EntityKey(6)>
    Public Property REANALYSIS() As Decimal
    Public Property LOW_LIMIT() As Double?
    Public Property HIGH_LIMIT() As Double?
    Public Property LOW_SPEC() As Double?
    Public Property HIGH_SPEC() As Double?
    Public Property LOW_DEV() As Double?
    Public Property REL_LOW_DEV() As String
    Public Property TARGET() As Double?
    Public Property HIGH_DEV() As Double?
    Public Property REL_HIGH_DEV() As String

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

Public Class RndvSchEvTestPlan
    Inherits BaseEntity
    Implements RnD.Common.Interfaces.IEventRules
    Implements RnD.Common.IEntity
    Implements RnD.Common.Interfaces.IHasSequence

#Enable Warning

    ''' <summary>
    ''' ID is the only key property here. PARENT_ID is nullable, so an entry may have no parent.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property ID() As Decimal
    Public Property PARENT_ID() As Decimal?
    Public Property EV() As Decimal
    Public Property OBJ_ID() As Decimal
    Public Property OBJ_VERSION() As Decimal
    ''' <summary>
    ''' Raw string storage behind OBJ_TYPE. Its setter is Protected, so code outside the class
    ''' hierarchy can change the value only through OBJ_TYPE.
    ''' </summary>
    <Obsolete>
    Public Property OBJ_TYPE_STR() As String
        Get
            Return _OBJ_TYPE_STR
        End Get
        Protected Set(ByVal value As String)
            _OBJ_TYPE_STR = value
        End Set
    End Property
    Private _OBJ_TYPE_STR As String
    ''' <summary>
    ''' The getter runs EdmFunctions.ConvertObjectType on the stored string at every read, and
    ''' nothing is cached. The setter stores EnumExtensions.GetDescription of the value, so the
    ''' stored text depends on that description.
    ''' </summary>
    Public Property OBJ_TYPE() As ObjectType
        Get
            Return EdmFunctions.ConvertObjectType(OBJ_TYPE_STR)
        End Get
        Set(ByVal value As ObjectType)
            OBJ_TYPE_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property
    Public Property OBJ_NODE() As Decimal?
    Public Property OBJ_CONTEXT() As Decimal?
    Public Property OBJ_CONTEXT_KEY1() As String
    Public Property OBJ_CONTEXT_KEY2() As String
    Public Property OBJ_CONTEXT_KEY3() As String
    Public Property OBJ_CONTEXT_KEY4() As String
    Public Property OBJ_CONTEXT_KEY5() As String
    <Obsolete>
    Public Property ASSIGNMENT_STATE_STR() As String
        Get
            Return _ASSIGNMENT_STATE_STR
        End Get
        Protected Set(ByVal value As String)
            _ASSIGNMENT_STATE_STR = value
        End Set
    End Property
    Private _ASSIGNMENT_STATE_STR As String
    ''' <summary>
    ''' Follows the same string-backed pattern as OBJ_TYPE, using EdmFunctions.ConvertThreeState on
    ''' read and GetDescription on write.
    ''' </summary>
    Public Property ASSIGNMENT_STATE() As ThreeState
        Get
            Return EdmFunctions.ConvertThreeState(ASSIGNMENT_STATE_STR)
        End Get
        Set(ByVal value As ThreeState)
            ASSIGNMENT_STATE_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property
    Public Property IS_DEFINITION() As Boolean?
    Public Property HAS_CHILDREN() As Boolean?
    Public Property LOADED() As Boolean?
    ''' <summary>
    ''' Overridable navigation property with an explicit backing field, which lets Entity Framework
    ''' substitute a proxy subclass that overrides it.
    ''' </summary>
    Public Overridable Property RndvSchEv() As RndvSchEv
        Get
            Return _RndvSchEv
        End Get
        Set(ByVal value As RndvSchEv)
            _RndvSchEv = value
        End Set
    End Property
    Private _RndvSchEv As RndvSchEv

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

Public Class RndvScIcPk
    Inherits BaseEntity
    Implements RnD.Common.Interfaces.IEventRules
    Implements RnD.Common.IEntity

#Enable Warning

    ''' <summary>
    ''' The key is the three-part combination SC, IC, ICNODE.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property SC() As Decimal
    <Attributes.EntityKey(2)>
    Public Property IC() As Decimal
    <Attributes.EntityKey(3)>
    Public Property ICNODE() As Decimal

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

Public Class RndvScIiSpreadSheet
    Inherits BaseEntity
    Implements RnD.Common.Interfaces.IEventRules
    Implements RnD.Common.IEntity
    Implements RnD.Common.Interfaces.ISpreadSheetEntityLink(Of RndvSpreadSheetOp)

#Enable Warning

    ''' <summary>
    ''' The five key properties identify the row. ID carries no EntityKey attribute, yet it supplies
    ''' the interface's ID.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property SC() As Decimal
    <Attributes.EntityKey(2)>
    Public Property IC() As Decimal
    <Attributes.EntityKey(3)>
    Public Property ICNODE() As Decimal
    <Attributes.EntityKey(4)>
    Public Property II() As Decimal
    <Attributes.EntityKey(5)>
    Public Property IINODE() As Decimal
    Public Property ID() As Decimal Implements RnD.Common.Interfaces.ISpreadSheetEntityLink(Of RndvSpreadSheetOp).ID

    ''' <summary>
    ''' Overridable navigation properties that Entity Framework can override in a proxy.
    ''' </summary>
    Public Overridable Property RndvScIi() As RndvScIi

    ''' <summary>
    ''' Satisfies the interface's RndvSpreadSheet member, typed as RndvSpreadSheetOp through the
    ''' generic argument.
    ''' </summary>
    Public Overridable Property RndvSpreadSheet() As RndvSpreadSheetOp Implements RnD.Common.Interfaces.ISpreadSheetEntityLink(Of RndvSpreadSheetOp).RndvSpreadSheet

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
