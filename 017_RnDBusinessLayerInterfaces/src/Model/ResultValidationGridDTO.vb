' Defines a grid DTO whose generic base takes its nested cell and row classes as type arguments.
' Each row identifies a parameter group and a parameter and carries a format string. Each cell
' carries the sample, parameter, version, lifecycle, status, value and comment data, plus a list
' of SpecDto limit sets. The cell's TypeName and ObjectType are fixed by the class, so writing to
' them changes nothing.
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model.RnDSuiteGrid
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Model
    ''' <summary>
    ''' The nested cell and row classes are passed as the base type's generic arguments, which links
    ''' this grid type to them.
    ''' </summary>
    Public Class ResultValidationGridDTO
        Inherits RnDSuiteGridDataBaseDTO(Of ResultValidationGridDTO.ResultValidationCellDto, ResultValidationGridDTO.RowDto)

        ''' <summary>
        ''' The row base is given the same cell type as the grid, so rows and grid agree on one cell
        ''' class.
        ''' </summary>
        Public Class RowDto
            Inherits RnDSuiteGridDataRowBaseDTO(Of ResultValidationCellDto)

            Public Property ParameterGroupDescription As String
            Public Property ParameterGroupId As Decimal
            Public Property ParameterDescription As String
            Public Property ParameterId As Decimal
            Public Property Format As String
        End Class

        Public Class ResultValidationCellDto
            Inherits RnDSuiteGridDataCellBaseDTO
            Implements IHasSample,
                IHasComment,
                IEntityWithChartAssignment,
                IDTOWithLifecycle,
                IHasParent

            ''' <summary>
            ''' Set once per instance from the runtime type, so a derived class would report its own
            ''' name.
            ''' </summary>
            Private ReadOnly mTypeName As String = Me.GetType().Name


            Public Property SampleId As Decimal? Implements IHasSample.SampleId
            Public Property ParameterGroup As Decimal?
            Public Property ParameterGroupNode As Decimal?
            Public Property Parameter As Decimal?
            Public Property Version As Decimal?
            Public Property ParameterNode As Decimal?
            Public Property Comment As String Implements IHasComment.Comment
            Public Property LastComment As String
            ''' <summary>
            ''' Derived from LastComment, not Comment: a cell whose Comment is set but whose
            ''' LastComment is Nothing or empty reports False.
            ''' </summary>
            Public ReadOnly Property HasComments As Boolean
                Get
                    Return Not String.IsNullOrEmpty(LastComment)
                End Get
            End Property

            ''' <summary>
            ''' The getter always returns ObjectType.Result and the setter discards its value, so
            ''' any assignment has no effect.
            ''' </summary>
            Public Property ObjectType As ObjectType
                Get
                    Return ObjectType.Result
                End Get
                Set
                End Set
            End Property
            Public Property NumericValue As Double?
            Public Property Style As String
            ''' <summary>
            ''' Has no initializer, so it stays Nothing until assigned.
            ''' </summary>
            Public Property Specs As List(Of SpecDto)
            Public Property Unit As String
            Public Property Format As String
            Public Property HasAttributes As Boolean
            Public Property LifeCycle As Decimal?
            Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion
            Public Property LifeCycleDescription As String
            Public Property StatusDescription As String
            Public Property Active As NullableBool
            Public Property AllowModify As AllowModify
            Public Property Status As Decimal? Implements IDTOWithLifecycle.Status

            ''' <summary>
            ''' Returns the name captured in mTypeName; the setter ignores what is assigned.
            ''' </summary>
            Public Property TypeName() As String Implements IBaseDTO.TypeName
                Get
                    Return mTypeName
                End Get
                Set(value As String)
                    ' DO NOTHING. Distingushing objects of the same type is not implemented yet. 
                End Set
            End Property
        End Class

        ''' <summary>
        ''' Numeric limits are nullable doubles, while the relative deviations, type and warning
        ''' fields are kept as strings.
        ''' </summary>
        Public Class SpecDto
            Public Property LowLimit As Double?
            Public Property HighLimit As Double?
            Public Property LowSpec As Double?
            Public Property HighSpec As Double?
            Public Property LowDeviation As Double?
            Public Property HighDeviation As Double?
            Public Property Target As Double?
            Public Property RelativeLowDeviation As String
            Public Property RelativeHighDeviation As String
            Public Property Type As String
            Public Property WarningLimit As String
            Public Property WarningSpec As String
            Public Property WarningTarget As String
        End Class

    End Class
End Namespace
