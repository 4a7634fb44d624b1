' Carries one stored contact image: a numeric ID, a description, an optional creation time, a
' numeric creator, tooltip text and the raw image bytes. Validation attributes mark the ID,
' creator and data properties. Every property stores and returns its private backing field
' unchanged.
Imports RnD.Common.Interfaces
Imports RnD.Common.Attributes
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Namespace Model
Public Class ContactImageDTO
    Inherits BaseDTO
#Region " Fields "
    Private _ID As Decimal
    Private _Description As String
    Private _CreationDate As System.Nullable(Of DateTimeOffset)
    Private _CreatedBy As Decimal
    Private _ToolTip As String
    Private _Data As Byte()
#End Region

#Region " Properties "
    <MaxRangeDecimal(12)>
    Public Property ID As Decimal
        Get
            Return _ID
        End Get
        Set(value As Decimal)
            _ID = value
        End Set
    End Property

    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(value As String)
            _Description = value
        End Set
    End Property

    Public Property CreationDate As Nullable(Of DateTimeOffset)
        Get
            Return _CreationDate
        End Get
        Set(value As Nullable(Of DateTimeOffset))
            _CreationDate = value
        End Set
    End Property
    ''' <summary>
    ''' CreatedBy holds a Decimal, not a name, even though it carries UserNameAttribute.
    ''' </summary>
    <UserNameAttribute>
    Public Property CreatedBy As Decimal
        Get
            Return _CreatedBy
        End Get
        Set(value As Decimal)
            _CreatedBy = value
        End Set
    End Property

    Public Property ToolTip As String
        Get
            Return _ToolTip
        End Get
        Set(value As String)
            _ToolTip = value
        End Set
    End Property

    ''' <summary>
    ''' The array is stored and returned as the same reference, so changing its bytes after
    ''' assignment also changes the data this DTO holds.
    ''' </summary>
    <IgnoreValidationAttribute>
    Public Property Data As Byte()
        Get
            Return _Data
        End Get
        Set(value As Byte())
            _Data = value
        End Set
    End Property

#End Region

End Class
End Namespace
