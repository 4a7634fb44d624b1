' Holds column and display settings as plain properties. COL_TP, SEQ, COL_LEN and DISP_WIDTH carry
' EntityKey attributes, while COL_ID, DISP_TITLE and the nullable members do not. ToString goes to
' RnDConnection.GetStringFunction.
Imports RnD.Common

Public Class RndvOtDetails
    Inherits BaseEntity
    Implements IEntity

    Public Sub New()
    End Sub


    <Attributes.EntityKey(1)> Public Property COL_TP As String
    <Attributes.EntityKey(2)> Public Property SEQ As Decimal
    Public Property COL_ID As String
    <Attributes.EntityKey(4)> Public Property COL_LEN As Decimal
    Public Property DISP_TP As Decimal?
    Public Property DISP_TITLE As String
    Public Property DISP_STYLE As Decimal?
    <Attributes.EntityKey(8)> Public Property DISP_WIDTH As Decimal
    Public Property DISP_FORMAT As String

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
