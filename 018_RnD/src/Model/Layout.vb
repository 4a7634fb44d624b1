' Presents one LayoutDetailDTO to the rest of the program as a read-only ILayout. The constructor
' hands the DTO and the API object to the CustomizationObject base. After that, every property
' reads one field of InternalDTO at the moment it is asked, so this class keeps no copies and no
' cache of its own. No property has a setter, so values change only through what InternalDTO
' holds. The fields cover a layout's identity, column settings, display settings and
' computed-column selectors.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.API
Namespace Model
    ''' <summary>
    ''' Implements ILayout purely by forwarding; each member is tied to the interface by its
    ''' Implements clause rather than by its name.
    ''' </summary>
    Public Class Layout
        Inherits CustomizationObject(Of LayoutDetailDTO, Model.EF.RndvLy)
        Implements ILayout

#Region "IModel Implementation"
        ''' <summary>
        ''' This constructor adds no validation of its own beyond whatever the base constructor does
        ''' with the DTO and API.
        ''' </summary>
        Public Sub New(ByVal aLayoutDetailDTO As LayoutDetailDTO, ByVal aApi As IAPI)
            MyBase.New(aLayoutDetailDTO, aApi)
        End Sub

        Friend Overrides Sub CommitChanges()
            Throw New NotImplementedException()
        End Sub
#End Region

#Region "ILayout Interface Implementation"
        ''' <summary>
        ''' Returns the DTO's Layout value unchanged; like the other Decimal properties here, it is
        ''' neither rounded nor converted.
        ''' </summary>
        Public ReadOnly Property Layout As Decimal Implements ILayout.Layout
            Get
                Return InternalDTO.Layout
            End Get
        End Property

        Public ReadOnly Property LayoutType As LayoutType Implements ILayout.LayoutType
            Get
                Return InternalDTO.LayoutType
            End Get
        End Property

        Public ReadOnly Property ShortDescription As String Implements ILayout.ShortDescription
            Get
                Return InternalDTO.ShortDescription
            End Get
        End Property

        ''' <summary>
        ''' Sequence may be Nothing, so callers that compare or sort on it must handle HasValue
        ''' being False instead of treating a missing sequence as 0.
        ''' </summary>
        Public ReadOnly Property Sequence As Nullable(Of Decimal) Implements ILayout.Sequence
            Get
                Return InternalDTO.Sequence
            End Get
        End Property

        Public ReadOnly Property ColumnID As String Implements ILayout.ColumnID
            Get
                Return InternalDTO.ColumnID
            End Get
        End Property

        ''' <summary>
        ''' VB matches Implements names without regard to case, so ColumnType satisfies
        ''' ILayout.Columntype; the same holds for the other lowercase interface names below, such
        ''' as Columnlength and Columnhidden.
        ''' </summary>
        Public ReadOnly Property ColumnType As String Implements ILayout.Columntype
            Get
                Return InternalDTO.ColumnType
            End Get
        End Property

        Public ReadOnly Property ColumnLength As Decimal Implements ILayout.Columnlength
            Get
                Return InternalDTO.ColumnLength
            End Get
        End Property

        Public ReadOnly Property ColumnOrder As Decimal Implements ILayout.Columnorder
            Get
                Return InternalDTO.ColumnOrder
            End Get
        End Property

        Public ReadOnly Property ColumnAscending As String Implements ILayout.Columnascending
            Get
                Return InternalDTO.ColumnAscending
            End Get
        End Property

        Public ReadOnly Property ColumnAlignmentHeader As Alignment Implements ILayout.ColumnAlignmentHeader
            Get
                Return InternalDTO.ColumnAlignmentHeader
            End Get
        End Property

        Public ReadOnly Property ColumnAlignment As Alignment Implements ILayout.ColumnAlignment
            Get
                Return InternalDTO.ColumnAlignment
            End Get
        End Property

        ''' <summary>
        ''' The five flags from here through ColumnFilterable are passed through as NullableBool
        ''' values, with no conversion to Boolean in this class.
        ''' </summary>
        Public ReadOnly Property ColumnHidden As NullableBool Implements ILayout.Columnhidden
            Get
                Return InternalDTO.ColumnHidden
            End Get
        End Property

        Public ReadOnly Property ColumnProtected As NullableBool Implements ILayout.Columnprotected
            Get
                Return InternalDTO.ColumnProtected
            End Get
        End Property

        Public ReadOnly Property ColumnFrozen As NullableBool Implements ILayout.ColumnFrozen
            Get
                Return InternalDTO.ColumnFrozen
            End Get
        End Property

        Public ReadOnly Property ColumnResizable As NullableBool Implements ILayout.ColumnResizable
            Get
                Return InternalDTO.ColumnResizable
            End Get
        End Property

        Public ReadOnly Property ColumnFilterable As NullableBool Implements ILayout.ColumnFilterable
            Get
                Return InternalDTO.ColumnFilterable
            End Get
        End Property

        Public ReadOnly Property DisplayFormat As String Implements ILayout.DisplayFormat
            Get
                Return InternalDTO.DisplayFormat
            End Get
        End Property

        Public ReadOnly Property DisplayStyle As Nullable(Of Decimal) Implements ILayout.DisplayStyle
            Get
                Return InternalDTO.DisplayStyle
            End Get
        End Property

        Public ReadOnly Property DisplayTitle As String Implements ILayout.DisplayTitle
            Get
                Return InternalDTO.DisplayTitle
            End Get
        End Property

        Public ReadOnly Property DisplayType As DisplayType Implements ILayout.DisplayType
            Get
                Return InternalDTO.DisplayType
            End Get
        End Property

        ''' <summary>
        ''' Reads the DTO field DisplayWidth; the Implements clause binds this property to
        ''' ILayout.DispalyWidth. Like Sequence and DisplayStyle, it can be Nothing.
        ''' </summary>
        Public ReadOnly Property DispalyWidth As Nullable(Of Decimal) Implements ILayout.DispalyWidth
            Get
                Return InternalDTO.DisplayWidth
            End Get
        End Property

        ''' <summary>
        ''' The Computed properties from here on expose typed ids, selector strings and title
        ''' settings straight from the DTO; no selector string is parsed or checked in this class.
        ''' </summary>
        Public ReadOnly Property ComputedTypeId As LayoutColumnId Implements ILayout.Computedtypeid
            Get
                Return InternalDTO.ComputedTypeId
            End Get
        End Property

        Public ReadOnly Property ComputedIdSelector As String Implements ILayout.Computedidselector
            Get
                Return InternalDTO.ComputedIdSelector
            End Get
        End Property

        Public ReadOnly Property ComputedPropertyType As LayoutColumnType Implements ILayout.Computedpropertytype
            Get
                Return InternalDTO.ComputedPropertyType
            End Get
        End Property

        Public ReadOnly Property ComputedPropertySelector As String Implements ILayout.Computedpropertyselector
            Get
                Return InternalDTO.ComputedPropertySelector
            End Get
        End Property

        ''' <summary>
        ''' Unlike the flag properties above, this is a plain Boolean, so it always yields true or
        ''' false.
        ''' </summary>
        Public ReadOnly Property ComputedTitleUsesConvention As Boolean Implements ILayout.ComputedTitleUsesConvention
            Get
                Return InternalDTO.ComputedTitleUsesConvention
            End Get
        End Property

        Public ReadOnly Property ComputedTitleObjectType As ObjectType Implements ILayout.Computedtitleobjecttype
            Get
                Return InternalDTO.ComputedTitleObjectType
            End Get
        End Property

        Public ReadOnly Property ComputedTitlePropertySelector As String Implements ILayout.ComputedTitlePropertySelector
            Get
                Return InternalDTO.ComputedTitlePropertySelector
            End Get
        End Property
#End Region


    End Class
End Namespace
