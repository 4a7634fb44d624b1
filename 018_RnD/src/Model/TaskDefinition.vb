Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace Model
    ''' <summary>
    ''' Read-only wrapper over a task definition header. Scripts cannot change any of its values
    ''' through this class.
    ''' </summary>
    Public Class TaskDefinition
        Inherits CustomizationObject(Of TaskDefinitionHeaderDTO, RndvTk)
        Implements ITaskDefinition

        ''' <summary>
        ''' The header DTO and API go straight to the base class; this class declares no fields and
        ''' no setters, so the DTO is the only source of its values.
        ''' </summary>
        Public Sub New(aTaskDefinitionHeaderDTO As TaskDefinitionHeaderDTO, aApi As API.IAPI)
            MyBase.New(aTaskDefinitionHeaderDTO, aApi)
        End Sub

        Public ReadOnly Property ShortDescription As String Implements ITaskDefinition.ShortDescription
            Get
                Return InternalDTO.ShortDescription
            End Get
        End Property

        Public ReadOnly Property TaskType As String Implements ITaskDefinition.TaskType
            Get
                ' TaskType is returned as a plain string, with no conversion to an enum here.
                Return InternalDTO.TaskType
            End Get
        End Property

        Public ReadOnly Property ID As Decimal? Implements ITaskDefinition.Id
            Get
                Return InternalDTO.Id
            End Get
        End Property

        Public ReadOnly Property Version As Decimal? Implements ITaskDefinition.Version
            Get
                ' Version is read from the DTO's ObjectVersion member, not one named Version.
                Return InternalDTO.ObjectVersion
            End Get
        End Property

        Public ReadOnly Property Description As String Implements ITaskDefinition.Description
            Get
                Return InternalDTO.Description
            End Get
        End Property

        ''' <summary>
        ''' The name OverridenIsEnabled matches the ITaskDefinition member it implements.
        ''' </summary>
        Public ReadOnly Property OverridenIsEnabled As NullableBool Implements ITaskDefinition.OverridenIsEnabled
            Get
                ' Passed through from the DTO unchanged; this wrapper exposes no separate
                ' IsEnabled value beside it.
                Return InternalDTO.OverridenIsEnabled
            End Get
        End Property

    End Class
End Namespace
