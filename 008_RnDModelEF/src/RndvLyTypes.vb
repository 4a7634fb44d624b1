' Lookup entity for a layout type, keyed on LY_TP, with a description and a collection of related
' RndvLy rows. The enum-typed LY_TP is not stored by itself; it is converted to and from the
' string LY_TP_STR on every access.
Imports RnD.Common
Imports RnD.Common.Enums

Public Class RndvLyTypes

    Inherits BaseEntity
    Implements IEntity

    Public Sub New()
        ' Starts with an empty set, so the navigation collection is not Nothing on a new instance.
        Me.RndvLy = New HashSet(Of RndvLy)
    End Sub

#Region "Properties"
    Private _LY_TP_STR As String
    <Obsolete>
    Public Property LY_TP_STR As String
        Get
            Return _LY_TP_STR
        End Get
        Protected Set(value As String)
            _LY_TP_STR = value
        End Set
    End Property

    <Attributes.EntityKey(2)>
    Public Property LY_TP As LayoutType
        Get
            ' Each read re-parses LY_TP_STR through ConvertLayoutType, so the value follows
            ' whatever text is stored.
            Return Enums.EdmFunctions.ConvertLayoutType(LY_TP_STR)
        End Get
        Set(value As LayoutType)
            ' Stores the enum's description text through the protected setter, so outside code can
            ' change LY_TP_STR only through LY_TP.
            LY_TP_STR = value.GetDescription()
        End Set
    End Property

    Public Property DESCRIPTION As String

    Public Overridable Property RndvLy As ICollection(Of RndvLy)
#End Region

#Region "Methods"
    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function
#End Region

End Class
