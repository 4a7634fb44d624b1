Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model


Namespace Model
    ''' <summary>
    ''' Read-only view of one visual style property setting. No member can be changed, so
    ''' CommitChanges has nothing to write.
    ''' </summary>
    Public Class Style
        Inherits CustomizationObject(Of StyleDto, EF.RndvCyStyle)
        Implements IStyle

        ''' <summary>
        ''' Both arguments pass straight to the base constructor, and no validation is done here.
        ''' </summary>
        Public Sub New(aStyleDto As StyleDto, aApi As API.IAPI)
            MyBase.New(aStyleDto, aApi)
        End Sub

#Region " VisualStyle"
        ''' <summary>
        ''' VisualStyle, PropertyName and PropertyValue are returned exactly as the DTO holds them,
        ''' with no trimming or conversion.
        ''' </summary>
        Public ReadOnly Property VisualStyle As String Implements IStyle.VisualStyle
            Get
                Return InternalDTO.VisualStyle
            End Get
        End Property

#End Region
#Region " PropertyName"

        Public ReadOnly Property PropertyName As String Implements IStyle.PropertyName
            Get
                Return InternalDTO.PropertyName
            End Get
        End Property

#End Region
#Region " PropertyValue"
        Public ReadOnly Property PropertyValue As String Implements IStyle.PropertyValue
            Get
                Return InternalDTO.PropertyValue

            End Get
        End Property

#End Region

#Region " Sequence"

        ''' <summary>
        ''' Sequence is a plain Decimal, not nullable, so every style exposes a number here.
        ''' </summary>
        Public ReadOnly Property Sequence As Decimal Implements IStyle.Sequence
            Get
                Return InternalDTO.Sequence

            End Get
        End Property

#End Region

#Region " PropertyValueOptions"
        ''' <summary>
        ''' The type is IEnumerable, so callers outside this class see only enumeration, even though
        ''' the underlying object is the DTO's own.
        ''' </summary>
        Public ReadOnly Property PropertyValueOptions As IEnumerable(Of String) Implements IStyle.PropertyValueOptions
            Get
                ' Returns the DTO's own sequence, not a copy.
                Return InternalDTO.PropertyValueOptions

            End Get
        End Property

#End Region

        ''' <summary>
        ''' The body is empty because no member has a setter, so there are no edits to send.
        ''' </summary>
        Friend Overrides Sub CommitChanges()

        End Sub

    End Class
End Namespace
