' Data transfer object for an equipment header: identity, descriptions, costs, dates, location,
' status and lifecycle fields, with DataAnnotations and custom attributes limiting lengths and
' decimal sizes. Versioning code reads ID as the object id and gets a fixed ObjectType from the
' same instance. Lifecycle handling reads Status and LifecycleVersion through IDTOWithLifecycle.
' HasComments is not stored but computed from LastComment.
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports System.ComponentModel.DataAnnotations

Namespace Model
Public Class EquipmentHeaderDTO
    Inherits HasComputedAllowModify
    Implements IHasId, IDTOWithLifecycle, ISupportsVersioning, IAssignableToWorkspaceDTO



    Public Sub New()
        MyBase.New()
        Me.HasAnyChildren = False
    End Sub
    <Key>
    Public Property ID As Decimal? Implements IHasId.ID, ISupportsVersioning.ObjectId
    <Required>
    <MaxRangeDecimal(12, 4)>
    Public Property ObjectVersion As Decimal? Implements ISupportsVersioning.ObjectVersion
    <MaxLength(20)>
    Public Property ShortDescription As String
    <MaxLength(80)>
    Public Property Description As String
    Public Property Category As String
    Public Property CategoryDescription As String
    ''' <summary>
    ''' Not nullable, so it reads 0 until assigned; workspace assignment reads it through
    ''' IAssignableToWorkspaceDTO.
    ''' </summary>
    Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID
    <MaxLength(255)>
    Public Property StatusStyle1 As String
    Public Property SerialNumber As String
    <MaxRangeDecimal(12)>
    Public Property Location As Decimal?
    <MaxLength(20)>
    Public Property Supplier As String
    Public Property InvestmentCost As Double?
    Public Property UsageCost As Double?
    Public Property InvestmentCostUnit As String
    Public Property UsageCostUnit As String
    Public Property InstalationDate As DateTimeOffset?
    Public Property InServiceDate As DateTimeOffset?
    <MaxLength(255)>
    Public Property OperationalConditions As String
    <MaxLength(255)>
    Public Property Usage As String

    ''' <summary>
    ''' The attribute marks LogHistory to be left out of custom exports.
    ''' </summary>
    <PreventCustomExportAttribute>
    Public Property LogHistory As NullableBool

    Public Property WarningLevel As Decimal?

    Public Property LastComment As String
    ReadOnly Property HasComments As Boolean
        Get
            ' True only for a non-null, non-empty LastComment; a single space still counts, giving
            ' True.
            Return Not String.IsNullOrEmpty(LastComment)
        End Get
    End Property
    Public ReadOnly Property ObjectType As ObjectType Implements ISupportsVersioning.ObjectType
        Get
            Return Global.RnD.Common.Enums.ObjectType.Equipment
        End Get
    End Property
    Public Property HasAnyChildren As Boolean

    ''' <summary>
    ''' YAXLib skips this flag when serializing the object.
    ''' </summary>
    <YAXLib.YAXDontSerialize()>
    Public Property HasSOP As Boolean

    <MaxRangeDecimal(12, 0)>
    Public Property LifeCycle As Decimal?

    <MaxLength(40)>
    Public Property LifeCycleDescription As String

    <MaxRangeDecimal(12, 4)>
    Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion

    Public Property Active As NullableBool
    Public Property IsLocationActive As NullableBool

    Public Property AllowModify As AllowModify
    Public Property StatusDescription As String
    Public Property Status As Decimal? Implements IDTOWithLifecycle.Status

    Public Property Comment As String

End Class
End Namespace
