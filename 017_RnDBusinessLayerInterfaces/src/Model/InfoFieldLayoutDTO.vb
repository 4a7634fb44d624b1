' Links an info field, given by ID and version, to a layout, given by ID, version and LayoutType,
' together with a short description and a default flag. Unlike the other DTOs here it does not
' inherit BaseDTO, and every property simply stores and returns its backing field.
Namespace Model
Public Class InfoFieldLayoutDTO
    Private _InfoField As Decimal
    Public Property InfoField As Decimal
        Get
            Return _InfoField
        End Get
        Set(value As Decimal)
            _InfoField = value
        End Set
    End Property

    Private _InfoFieldVersion As Decimal
    Public Property InfoFieldVersion As Decimal
        Get
            Return _InfoFieldVersion
        End Get
        Set(value As Decimal)
            _InfoFieldVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Layout and InfoField are numeric keys held as Decimal, so both read 0 until they are
    ''' assigned.
    ''' </summary>
    Private _Layout As Decimal

    Public Property Layout As Decimal
        Get
            Return _Layout
        End Get
        Set(value As Decimal)
            _Layout = value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores whatever it receives, so keeping LayoutVersion at 0 or at the layout's
    ''' version is the job of the code that fills it.
    ''' </summary>
    Private _LayoutVersion As Decimal
    ''' <summary>
    ''' Can only be 0 or Layout.Version
    ''' </summary>
    ''' <value>Version number or 0</value>
    Public Property LayoutVersion As Decimal
        Get
            Return _LayoutVersion
        End Get
        Set(value As Decimal)
            _LayoutVersion = value
        End Set
    End Property

    Private _LayoutType As Global.RnD.Common.Enums.LayoutType
    Public Property LayoutType As Global.RnD.Common.Enums.LayoutType
        Get
            Return _LayoutType
        End Get
        Set(value As Global.RnD.Common.Enums.LayoutType)
            _LayoutType = value
        End Set
    End Property

    Private _ShortDescription As String

    Public Property ShortDescription As String
        Get
            Return _ShortDescription
        End Get
        Set(value As String)
            _ShortDescription = value
        End Set
    End Property

    ''' <summary>
    ''' Starts False, so a new instance does not count as this kind of layout until the flag is set.
    ''' </summary>
    Private _IsDefault As Boolean
    ''' <summary>
    ''' This property holds the information whether or not this is a layout to display in IF grid but no in Project/Subproject
    ''' </summary>
    ''' <value>True or False</value>
    Public Property IsDefault As Boolean
        Get
            Return _IsDefault
        End Get
        Set(value As Boolean)
            _IsDefault = value
        End Set
    End Property

End Class
End Namespace
