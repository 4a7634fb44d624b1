Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Layout

    ''' <summary>
    ''' Layout of the equipment intervention list: the standard columns of InterventionDTO, in its declaration order.
    ''' </summary>
    Public Class EquipmentInterventionListLayoutConfiguration
        Inherits GenericLayoutConfiguration(Of Global.RnD.BusinessLayer.Interfaces.InterventionDTO)

        ''' <summary>
        ''' The session goes straight to the base constructor; this class stores nothing else.
        ''' </summary>
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Fixed to EquipmentInterventionList. The type argument is InterventionDTO, taken directly
        ''' from the Interfaces namespace rather than a Model sub-namespace.
        ''' </summary>
        Public Overrides ReadOnly Property LayoutType As Global.RnD.Common.Enums.LayoutType
            Get
                Return Global.RnD.Common.Enums.LayoutType.EquipmentInterventionList
            End Get
        End Property

        ''' <summary>
        ''' A constant True, the same as every other configuration in this folder.
        ''' </summary>
        Public Overrides ReadOnly Property Editable As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' A constant True, so this list reports a default sort.
        ''' </summary>
        Public Overrides ReadOnly Property HasDefaultSort As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Built once per instance: on the first read GetPropertyMetadata runs 29 times, once per
        ''' entry, and the result is kept in mPropertyMetadata. Later reads skip the block entirely.
        ''' </summary>
        Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
            Get
                If mPropertyMetadata Is Nothing Then
                    ' Value and unit properties sit next to each other (CalTimeValue/CalTimeUnit,
                    ' FrequencyValue/FrequencyUnit, GraceValue/GraceUnit,
                    ' UpfrontValue/UpfrontUnit). Each key is followed by its Version or Node
                    ' companion, so inserting a new entry between such a pair splits them in the
                    ' resulting order.
                    mPropertyMetadata = New List(Of PropertyMetadataDTO) From {
                        GetPropertyMetadata(Function() LayoutSource.Version),
                        GetPropertyMetadata(Function() LayoutSource.Severity),
                        GetPropertyMetadata(Function() LayoutSource.Description),
                        GetPropertyMetadata(Function() LayoutSource.CalValue),
                        GetPropertyMetadata(Function() LayoutSource.CalCost),
                        GetPropertyMetadata(Function() LayoutSource.CalTimeValue),
                        GetPropertyMetadata(Function() LayoutSource.CalTimeUnit),
                        GetPropertyMetadata(Function() LayoutSource.FrequencyValue),
                        GetPropertyMetadata(Function() LayoutSource.FrequencyUnit),
                        GetPropertyMetadata(Function() LayoutSource.LastScheduled),
                        GetPropertyMetadata(Function() LayoutSource.LastCount),
                        GetPropertyMetadata(Function() LayoutSource.LastValue),
                        GetPropertyMetadata(Function() LayoutSource.GraceValue),
                        GetPropertyMetadata(Function() LayoutSource.GraceUnit),
                        GetPropertyMetadata(Function() LayoutSource.WarningLevel),
                        GetPropertyMetadata(Function() LayoutSource.UpfrontValue),
                        GetPropertyMetadata(Function() LayoutSource.UpfrontUnit),
                        GetPropertyMetadata(Function() LayoutSource.SampleType),
                        GetPropertyMetadata(Function() LayoutSource.SampleTypeVersion),
                        GetPropertyMetadata(Function() LayoutSource.MethodDefinition),
                        GetPropertyMetadata(Function() LayoutSource.MethodDefinitionVersion),
                        GetPropertyMetadata(Function() LayoutSource.Sample),
                        GetPropertyMetadata(Function() LayoutSource.ParameterGroup),
                        GetPropertyMetadata(Function() LayoutSource.ParameterGroupNode),
                        GetPropertyMetadata(Function() LayoutSource.Parameter),
                        GetPropertyMetadata(Function() LayoutSource.ParameterNode),
                        GetPropertyMetadata(Function() LayoutSource.Method),
                        GetPropertyMetadata(Function() LayoutSource.MethodNode),
                        GetPropertyMetadata(Function() LayoutSource.FrequencyCustomFunction)
                    }
                End If
                ' The same list instance is returned on each read, never a fresh copy.
                Return mPropertyMetadata
            End Get
        End Property

    End Class
End Namespace
