Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Layout

    ''' <summary>
    ''' Layout of the equipment list: the standard columns of EquipmentHeaderDTO, in its declaration order.
    ''' </summary>
    Public Class EquipmentListLayoutConfiguration
        Inherits GenericLayoutConfiguration(Of Global.RnD.BusinessLayer.Interfaces.Model.EquipmentHeaderDTO)

        ''' <summary>
        ''' Forwards the session unchanged to GenericLayoutConfiguration.
        ''' </summary>
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Fixed to EquipmentList, distinct from the equipment intervention list configuration,
        ''' which wraps a different DTO.
        ''' </summary>
        Public Overrides ReadOnly Property LayoutType As Global.RnD.Common.Enums.LayoutType
            Get
                Return Global.RnD.Common.Enums.LayoutType.EquipmentList
            End Get
        End Property

        ''' <summary>
        ''' A constant True; nothing here makes editability depend on the data.
        ''' </summary>
        Public Overrides ReadOnly Property Editable As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' A constant True.
        ''' </summary>
        Public Overrides ReadOnly Property HasDefaultSort As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' The first read fills mPropertyMetadata with 26 entries, and every later read returns
        ''' that same stored list. Because the check is only against Nothing, the list is never
        ''' rebuilt by this getter once set.
        ''' </summary>
        Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
            Get
                If mPropertyMetadata Is Nothing Then
                    ' Unlike the intervention list, the two cost values come first and their two
                    ' units follow, rather than alternating value and unit. InstalationDate is the
                    ' DTO's own property name, so the lambda must match that spelling.
                    mPropertyMetadata = New List(Of PropertyMetadataDTO) From {
                        GetPropertyMetadata(Function() LayoutSource.ShortDescription),
                        GetPropertyMetadata(Function() LayoutSource.Description),
                        GetPropertyMetadata(Function() LayoutSource.Category),
                        GetPropertyMetadata(Function() LayoutSource.CategoryDescription),
                        GetPropertyMetadata(Function() LayoutSource.StatusStyle1),
                        GetPropertyMetadata(Function() LayoutSource.SerialNumber),
                        GetPropertyMetadata(Function() LayoutSource.Location),
                        GetPropertyMetadata(Function() LayoutSource.Supplier),
                        GetPropertyMetadata(Function() LayoutSource.InvestmentCost),
                        GetPropertyMetadata(Function() LayoutSource.UsageCost),
                        GetPropertyMetadata(Function() LayoutSource.InvestmentCostUnit),
                        GetPropertyMetadata(Function() LayoutSource.UsageCostUnit),
                        GetPropertyMetadata(Function() LayoutSource.InstalationDate),
                        GetPropertyMetadata(Function() LayoutSource.InServiceDate),
                        GetPropertyMetadata(Function() LayoutSource.OperationalConditions),
                        GetPropertyMetadata(Function() LayoutSource.Usage),
                        GetPropertyMetadata(Function() LayoutSource.WarningLevel),
                        GetPropertyMetadata(Function() LayoutSource.LastComment),
                        GetPropertyMetadata(Function() LayoutSource.HasAnyChildren),
                        GetPropertyMetadata(Function() LayoutSource.HasSOP),
                        GetPropertyMetadata(Function() LayoutSource.LifeCycle),
                        GetPropertyMetadata(Function() LayoutSource.LifeCycleDescription),
                        GetPropertyMetadata(Function() LayoutSource.LifecycleVersion),
                        GetPropertyMetadata(Function() LayoutSource.StatusDescription),
                        GetPropertyMetadata(Function() LayoutSource.Status),
                        GetPropertyMetadata(Function() LayoutSource.Comment)
                    }
                End If
                ' Returns the cached list by reference.
                Return mPropertyMetadata
            End Get
        End Property

    End Class
End Namespace
