' Exposes a frame through IFrame as a set of read-only values, each taken straight from the
' wrapped FrameFullDTO. Committing passes the whole object to the API's SaveFrame.
#Region " Imports "

Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

#End Region

Namespace Model

Public Class Frame : Inherits CustomizationObject(Of FrameFullDTO, RndvFr)
    Implements IFrame


#Region " Constructor "

    ''' <summary>
    ''' Calls the base parameterless constructor, which supplies no DTO or API and skips the mapping
    ''' initialisers that the public constructor runs.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal aFrameFullDTO As FrameFullDTO, ByVal aApi As API.IAPI)
        MyBase.New(aFrameFullDTO, aApi)
    End Sub

#End Region

#Region " Interface Implementation "

    ''' <summary>
    ''' Hands this frame to the API's SaveFrame; within this class it is the only step that persists
    ''' anything.
    ''' </summary>
    Friend Overrides Sub CommitChanges()
        InstanceAPI.SaveFrame(Me)
    End Sub

#Region " Properties "


    Public ReadOnly Property ID As Nullable(Of Decimal) Implements IFrame.ID
        Get
            Return InternalDTO.ID
        End Get
    End Property

    Public ReadOnly Property Version As Nullable(Of Decimal) Implements IFrame.Version
        Get
            Return InternalDTO.Version
        End Get
    End Property

    Public ReadOnly Property Context As Decimal? Implements IFrame.Context
        Get
            Return InternalDTO.Context
        End Get
    End Property


    Public ReadOnly Property AllowModify As Common.Enums.AllowModify Implements IFrame.AllowModify
        Get
            ' Requires the DTO to be a HasComputedAllowModify at run time; otherwise CType throws
            ' InvalidCastException.
            Return CType(InternalDTO, HasComputedAllowModify).AllowModify
        End Get
    End Property

    Public ReadOnly Property IsActive As Common.Enums.NullableBool Implements IFrame.IsActive
        Get
            ' Maps to the DTO's Active field and keeps its three-state NullableBool instead of a
            ' plain Boolean.
            Return InternalDTO.Active
        End Get
    End Property

    Public ReadOnly Property Status As Decimal? Implements IFrame.Status
        Get
            Return InternalDTO.Status
        End Get
    End Property

    Public ReadOnly Property LifeCycle As Decimal? Implements IFrame.LifeCycle
        Get
            Return InternalDTO.LifeCycle
        End Get
    End Property

    Public ReadOnly Property LifeCycleVersion As Decimal? Implements IFrame.LifeCycleVersion
        Get
            Return InternalDTO.LifeCycleVersion
        End Get
    End Property

#End Region

#End Region

End Class

End Namespace
