' Presents a worksheet type header DTO to customization code as a read-only IWorksheetType. Every
' property has only a getter, and each getter reads one field of the InternalDTO held by the
' CustomizationObject base, which receives the DTO and the API handle through the constructor.
' Nothing is cached, validated or computed here, so a property returns whatever the DTO holds at
' the moment it is read. Some properties read a field with another name: Version reads
' ObjectVersion, and LifeCycleID reads the same LifeCycle field as LifeCycle.
Imports RnD.API
Imports RnD.Common.Enums
Imports RnD.Customizations.Interfaces.Model

Imports RnD.BusinessLayer.Interfaces.Model

Imports RnD.Model.EF

Namespace Model

    ''' <summary>
    ''' The first type argument is the DTO type behind InternalDTO and the second is the EF type
    ''' RndvWt; IWorksheetType is met entirely by delegating to that DTO.
    ''' </summary>
    Public Class WorksheetType
        Inherits CustomizationObject(Of WorksheetTypeHeaderDTO, EF.RndvWt)
        Implements IWorksheetType


#Region "Constructor Interaction with Business Layer DTO"
        ''' <summary>
        ''' Both arguments go unchanged to the base constructor; there is no parameterless
        ''' constructor here, unlike the workspace wrappers.
        ''' </summary>
        Public Sub New(ByVal aWorksheetTypeHeaderDTO As WorksheetTypeHeaderDTO, ByVal aApi As IAPI)
            MyBase.New(aWorksheetTypeHeaderDTO, aApi)
        End Sub

#End Region

        Friend Overrides Sub CommitChanges()
            Throw New NotImplementedException()
        End Sub

#Region "IWorksheetType interface"

        ''' <summary>
        ''' This is the only getter that needs a particular run-time DTO type: DirectCast throws
        ''' InvalidCastException unless InternalDTO is a HasComputedAllowModify, instead of
        ''' returning a default value.
        ''' </summary>
        Public ReadOnly Property AllowModify As AllowModify Implements IWorksheetType.AllowModify
            Get
                Return DirectCast(Me.InternalDTO, HasComputedAllowModify).AllowModify
            End Get
        End Property

        Public ReadOnly Property IsActive As NullableBool Implements IWorksheetType.IsActive
            Get
                Return Me.InternalDTO.Active
            End Get
        End Property

        Public ReadOnly Property Status As Decimal? Implements IWorksheetType.Status
            Get
                Return Me.InternalDTO.Status
            End Get
        End Property

        ''' <summary>
        ''' Returns the raw LifeCycle number from the DTO; LifeCycleID further down reads the same
        ''' field.
        ''' </summary>
        Public ReadOnly Property LifeCycle() As Decimal? Implements IWorksheetType.LifeCycle
            Get
                Return Me.InternalDTO.LifeCycle
            End Get
        End Property

        Public ReadOnly Property LifeCycleVersion() As Decimal? Implements IWorksheetType.LifeCycleVersion
            Get
                Return Me.InternalDTO.LifeCycleVersion
            End Get
        End Property

        Public ReadOnly Property ID As Decimal? Implements IWorksheetType.ID
            Get
                Return Me.InternalDTO.ID
            End Get
        End Property

        ''' <summary>
        ''' Mapped from the DTO's ObjectVersion field, so a DTO with ObjectVersion = 3 reports
        ''' Version = 3.
        ''' </summary>
        Public ReadOnly Property Version As Decimal? Implements IWorksheetType.Version
            Get
                Return Me.InternalDTO.ObjectVersion
            End Get
        End Property

        Public ReadOnly Property ObjectType As ObjectType Implements IWorksheetType.ObjectType
            Get
                Return Me.InternalDTO.ObjectType
            End Get
        End Property

        Public ReadOnly Property ShortDescription As String Implements IWorksheetType.ShortDescription
            Get
                Return Me.InternalDTO.ShortDescription
            End Get
        End Property

        Public ReadOnly Property EffectiveFrom As DateTimeOffset? Implements IWorksheetType.EffectiveFrom
            Get
                Return Me.InternalDTO.EffectiveFrom
            End Get
        End Property

        Public ReadOnly Property EffectiveTill As DateTimeOffset? Implements IWorksheetType.EffectiveTill
            Get
                Return Me.InternalDTO.EffectiveTill
            End Get
        End Property

        Public ReadOnly Property Description As String Implements IWorksheetType.Description
            Get
                Return Me.InternalDTO.Description
            End Get
        End Property

        Public ReadOnly Property DescriptionDocument As String Implements IWorksheetType.DescriptionDocument
            Get
                Return Me.InternalDTO.DescriptionDocument
            End Get
        End Property

        Public ReadOnly Property DescriptionDocumentVersion As Decimal? Implements IWorksheetType.DescriptionDocumentVersion
            Get
                Return Me.InternalDTO.DescriptionDocumentVersion
            End Get
        End Property

        ''' <summary>
        ''' MinRows and MaxRows are plain Decimal, so unlike most properties here they are never
        ''' Nothing; the values are passed through with no check that MinRows is not greater than
        ''' MaxRows.
        ''' </summary>
        Public ReadOnly Property MinRows As Decimal Implements IWorksheetType.MinRows
            Get
                Return Me.InternalDTO.MinRows
            End Get
        End Property

        Public ReadOnly Property MaxRows As Decimal Implements IWorksheetType.MaxRows
            Get
                Return Me.InternalDTO.MaxRows
            End Get
        End Property

        Public ReadOnly Property WorksheetCodeMask As String Implements IWorksheetType.WorksheetCodeMask
            Get
                Return Me.InternalDTO.WorksheetCodeMask
            End Get
        End Property

        Public ReadOnly Property WorksheetCodeMaskVersion As Decimal? Implements IWorksheetType.WorksheetCodeMaskVersion
            Get
                Return Me.InternalDTO.WorksheetCodeMaskVersion
            End Get
        End Property

        ''' <summary>
        ''' WorksheetLifeCycle and WorksheetLifeCycleVersion are separate DTO fields from LifeCycle
        ''' and LifeCycleVersion, and this class never combines or compares the two pairs.
        ''' </summary>
        Public ReadOnly Property WorksheetLifeCycle As Decimal? Implements IWorksheetType.WorksheetLifeCycle
            Get
                Return Me.InternalDTO.WorksheetLifeCycle
            End Get
        End Property

        Public ReadOnly Property WorksheetLifeCycleVersion As Decimal? Implements IWorksheetType.WorksheetLifeCycleVersion
            Get
                Return Me.InternalDTO.WorksheetLifeCycleVersion
            End Get
        End Property

        ''' <summary>
        ''' ThreeState is returned as stored in the DTO, with no conversion to a Boolean.
        ''' </summary>
        Public ReadOnly Property InheritAttribute As ThreeState Implements IWorksheetType.InheritAttribute
            Get
                Return Me.InternalDTO.InheritAttribute
            End Get
        End Property

        Public ReadOnly Property ModifyReason As String Implements IWorksheetType.ModifyReason
            Get
                Return Me.InternalDTO.ModifyReason
            End Get
        End Property

        Public ReadOnly Property WorksheetTypeClass As String Implements IWorksheetType.WorksheetTypeClass
            Get
                Return Me.InternalDTO.WorksheetTypeClass
            End Get
        End Property


        Public ReadOnly Property LogHistory As NullableBool Implements IWorksheetType.LogHistory
            Get
                Return Me.InternalDTO.LogHistory
            End Get
        End Property


        ''' <summary>
        ''' Reads InternalDTO.LifeCycle, exactly like LifeCycle: a DTO with LifeCycle = 5 gives 5
        ''' from both properties, and Nothing gives Nothing from both.
        ''' </summary>
        Public ReadOnly Property LifeCycleID As Decimal? Implements IWorksheetType.LifeCycleID
            Get
                Return Me.InternalDTO.LifeCycle
            End Get
        End Property

        ''' <summary>
        ''' Read from its own DTO field; it is not looked up from LifeCycleID here.
        ''' </summary>
        Public ReadOnly Property LifeCycleDescription As String Implements IWorksheetType.LifeCycleDescription
            Get
                Return Me.InternalDTO.LifeCycleDescription
            End Get
        End Property


        Public ReadOnly Property StatusStyle1 As String Implements IWorksheetType.StatusStyle1
            Get
                Return Me.InternalDTO.StatusStyle1
            End Get
        End Property

        Public ReadOnly Property WorksheetLayout As Decimal? Implements IWorksheetType.WorksheetLayout
            Get
                Return Me.InternalDTO.WorksheetLayout
            End Get
        End Property

#End Region

    End Class


End Namespace
