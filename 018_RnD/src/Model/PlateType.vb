' Presents a plate-type header DTO as a read-only IPlateType, where each property passes one DTO
' field through. Most of these fields are nullable Decimal identifiers paired with a matching
' version number. Unlike the sibling wrappers, the base class is CustomizationObject with a second
' type argument, EF.RndvPlt, alongside the DTO. AllowModify is the only getter that does more than
' read a field, because it needs the DTO object to be a HasComputedAllowModify at run time.
Imports RnD.API
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common

Namespace Model
    Public Class PlateType
        Inherits CustomizationObject(Of PlateTypeHeaderDTO, EF.RndvPlt)
        Implements IPlateType

        ''' <summary>
        ''' The DTO given here becomes InternalDTO. For AllowModify to work, it must be a
        ''' HasComputedAllowModify, which this parameter type alone does not enforce.
        ''' </summary>
        Public Sub New(aPlateTypeHeaderDTO As PlateTypeHeaderDTO, aApi As IAPI)
            MyBase.New(aPlateTypeHeaderDTO, aApi)
        End Sub

        Friend Overrides Sub CommitChanges()
            Throw New NotImplementedException()
        End Sub

        Public ReadOnly Property AllowModify As Enums.AllowModify Implements IPlateType.AllowModify
            Get
                ' DirectCast performs no conversion. It succeeds only when the DTO object is a
                ' HasComputedAllowModify, and otherwise throws InvalidCastException on every read
                ' of this property.
                Return DirectCast(InternalDTO, HasComputedAllowModify).AllowModify
            End Get
        End Property

        ''' <summary>
        ''' IsActive reads the DTO field named Active, and only the name differs, since the value is
        ''' returned unchanged.
        ''' </summary>
        Public ReadOnly Property IsActive As Enums.NullableBool Implements IPlateType.IsActive
            Get
                Return InternalDTO.Active
            End Get
        End Property

        Public ReadOnly Property Status As Decimal? Implements IPlateType.Status
            Get
                Return InternalDTO.Status
            End Get
        End Property


        ''' <summary>
        ''' LifeCycle and LifeCycleVersion are separate DTO fields from PlateLifeCycle and
        ''' PlateLifeCycleVersion further down, and the two pairs are never mixed in this class.
        ''' </summary>
        Public ReadOnly Property LifeCycle As Decimal? Implements IPlateType.LifeCycle
            Get
                Return InternalDTO.LifeCycle
            End Get
        End Property

        Public ReadOnly Property LifeCycleVersion As Decimal? Implements IPlateType.LifeCycleVersion
            Get
                Return InternalDTO.LifeCycleVersion
            End Get
        End Property


        Public ReadOnly Property ID As Decimal? Implements IPlateType.ID
            Get
                Return InternalDTO.ID
            End Get
        End Property

        ''' <summary>
        ''' Version reads ObjectVersion, because the DTO field carries a different name from this
        ''' property.
        ''' </summary>
        Public ReadOnly Property Version As Decimal? Implements IPlateType.Version
            Get
                Return InternalDTO.ObjectVersion
            End Get
        End Property

        Public ReadOnly Property ObjectType As Enums.ObjectType Implements IPlateType.ObjectType
            Get
                Return InternalDTO.ObjectType
            End Get
        End Property

        Public ReadOnly Property ShortDescription As String Implements IPlateType.ShortDescription
            Get
                Return InternalDTO.ShortDescription
            End Get
        End Property

        ''' <summary>
        ''' EffectiveFrom and EffectiveTill are returned as stored. Nothing here checks that From
        ''' precedes Till or compares either with the current time.
        ''' </summary>
        Public ReadOnly Property EffectiveFrom As DateTimeOffset? Implements IPlateType.EffectiveFrom
            Get
                Return InternalDTO.EffectiveFrom
            End Get
        End Property

        Public ReadOnly Property EffectiveTill As DateTimeOffset? Implements IPlateType.EffectiveTill
            Get
                Return InternalDTO.EffectiveTill
            End Get
        End Property

        Public ReadOnly Property Description As String Implements IPlateType.Description
            Get
                Return InternalDTO.Description
            End Get
        End Property

        ''' <summary>
        ''' MaxRows and MaxColumns are non-nullable Decimal, so they always give a number. No range
        ''' check ties them to the RowNo or ColumnNo of any well.
        ''' </summary>
        Public ReadOnly Property MaxRows As Decimal Implements IPlateType.MaxRows
            Get
                Return InternalDTO.MaxRows
            End Get
        End Property

        Public ReadOnly Property MaxColumns As Decimal Implements IPlateType.MaxColumns
            Get
                Return InternalDTO.MaxColumns
            End Get
        End Property

        ''' <summary>
        ''' The mask text and PlateCodeMaskVersion are read from separate fields, and nothing here
        ''' checks that they match.
        ''' </summary>
        Public ReadOnly Property PlateCodeMask As String Implements IPlateType.PlateCodeMask
            Get
                Return InternalDTO.PlateCodeMask
            End Get
        End Property

        Public ReadOnly Property PlateCodeMaskVersion As Decimal? Implements IPlateType.PlateCodeMaskVersion
            Get
                Return InternalDTO.PlateCodeMaskVersion
            End Get
        End Property


        Public ReadOnly Property PlateLifeCycle As Decimal? Implements IPlateType.PlateLifeCycle
            Get
                Return InternalDTO.PlateLifeCycle
            End Get
        End Property

        Public ReadOnly Property PlateLifeCycleVersion As Decimal? Implements IPlateType.PlateLifeCycleVersion
            Get
                Return InternalDTO.PlateLifeCycleVersion
            End Get
        End Property

        Public ReadOnly Property InheritAttribute As Enums.ThreeState Implements IPlateType.InheritAttribute
            Get
                Return InternalDTO.InheritAttribute
            End Get
        End Property

        Public ReadOnly Property ModifyReason As String Implements IPlateType.ModifyReason
            Get
                Return InternalDTO.ModifyReason
            End Get
        End Property


        Public ReadOnly Property LogHistory As Enums.NullableBool Implements IPlateType.LogHistory
            Get
                Return InternalDTO.LogHistory
            End Get
        End Property

        ''' <summary>
        ''' LifeCycleID returns the same DTO field as LifeCycle, so the two properties always yield
        ''' the same value.
        ''' </summary>
        Public ReadOnly Property LifeCycleID As Decimal? Implements IPlateType.LifeCycleID
            Get
                Return InternalDTO.LifeCycle
            End Get
        End Property

        Public ReadOnly Property LifeCycleDescription As String Implements IPlateType.LifeCycleDescription
            Get
                Return InternalDTO.LifeCycleDescription
            End Get
        End Property

        Public ReadOnly Property StatusStyle1 As String Implements IPlateType.StatusStyle1
            Get
                Return InternalDTO.StatusStyle1
            End Get
        End Property

        ''' <summary>
        ''' Each of the three well layouts (assignment, data entry and validation) is an ID plus a
        ''' version. Both are nullable and read independently, so one can be Nothing while the other
        ''' has a value.
        ''' </summary>
        Public ReadOnly Property WellAssignmentLayout As Decimal? Implements IPlateType.WellAssignmentLayout
            Get
                Return InternalDTO.WellAssignmentLayout
            End Get
        End Property

        Public ReadOnly Property WellAssignmentLayoutVersion As Decimal? Implements IPlateType.WellAssignmentLayoutVersion
            Get
                Return InternalDTO.WellAssignmentLayoutVersion
            End Get
        End Property

        Public ReadOnly Property WellDataEntryLayout As Decimal? Implements IPlateType.WellDataEntryLayout
            Get
                Return InternalDTO.WellDataEntryLayout
            End Get
        End Property

        Public ReadOnly Property WellDataEntryLayoutVersion As Decimal? Implements IPlateType.WellDataEntryLayoutVersion
            Get
                Return InternalDTO.WellDataEntryLayoutVersion
            End Get
        End Property

        Public ReadOnly Property WellValidationLayout As Decimal? Implements IPlateType.WellValidationLayout
            Get
                Return InternalDTO.WellValidationLayout
            End Get
        End Property

        Public ReadOnly Property WellValidationLayoutVersion As Decimal? Implements IPlateType.WellValidationLayoutVersion
            Get
                Return InternalDTO.WellValidationLayoutVersion
            End Get
        End Property
    End Class
End Namespace
