' Presents a chart type definition, held in a ChartTypeFullDTO, to customisation code as
' IChartType. Each getter reads InternalDTO from the CustomizationObject base without conversion.
' Two interface names differ from the DTO fields they read: Version comes from ObjectVersion and
' IsActive from Active.
Imports RnD.API
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Customizations.Interfaces
Imports RnD.Model.EF

Namespace Model
Partial Public Class ChartType
    Inherits CustomizationObject(Of ChartTypeFullDTO, RndvCy)
    Implements IChartType

    ''' <summary>
    ''' Being Friend, construction without a DTO is limited to this assembly.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
    End Sub

    Public Sub New(aChartTypeFullDTO As ChartTypeFullDTO, aApi As IAPI)
        MyBase.New(aChartTypeFullDTO, aApi)
    End Sub

    ''' <summary>
    ''' ID, Version, LifeCycle, LifeCycleVersion and Status are all Decimal? and pass Nothing
    ''' through unchanged.
    ''' </summary>
    Public ReadOnly Property ID As Decimal? Implements IChartType.ID
        Get
            Return InternalDTO.ID
        End Get
    End Property

    Public ReadOnly Property Version As Decimal? Implements IChartType.Version
        Get
            Return InternalDTO.ObjectVersion
        End Get
    End Property

    Public ReadOnly Property LifeCycle As Decimal? Implements IChartType.LifeCycle
        Get
            Return InternalDTO.LifeCycle
        End Get
    End Property

    Public ReadOnly Property LifeCycleVersion As Decimal? Implements IChartType.LifeCycleVersion
        Get
            Return InternalDTO.LifeCycleVersion
        End Get
    End Property

    Public ReadOnly Property ShortDescription As String Implements IChartType.ShortDescription
        Get
            Return InternalDTO.ShortDescription
        End Get
    End Property

    ''' <summary>
    ''' AllowModify is returned as the DTO's enum value; nothing here enforces it, so callers must
    ''' check it themselves before changing the type.
    ''' </summary>
    Public ReadOnly Property AllowModify As AllowModify Implements IChartType.AllowModify
        Get
            Return InternalDTO.AllowModify
        End Get
    End Property

    Public ReadOnly Property IsActive As NullableBool Implements IChartType.IsActive
        Get
            Return InternalDTO.Active
        End Get
    End Property

    Public ReadOnly Property Status As Decimal? Implements IChartType.Status
        Get
            Return InternalDTO.Status
        End Get
    End Property

End Class

End Namespace
