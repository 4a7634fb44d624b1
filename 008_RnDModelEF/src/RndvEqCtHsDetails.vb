' Maps one audit detail row whose key is EQ, VERSION and the string CT, marked as EntityKey
' positions 1 to 3. The IExtendedAuditEntity members supply the sequence numbers and the changed
' PROPERTY name with its old and new text values.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

''' <summary>
''' table EQ modifications history. it is a list of updated attributes.
''' </summary>
Public Class RndvEqCtHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

    ' Constructor

    Public Sub New()

    End Sub

    ' Properties

    <EntityKey(1)>
    Public Property EQ As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    ''' <summary>
    ''' Unlike the Decimal key parts before it, CT is a String.
    ''' </summary>
    <EntityKey(3)>
    Public Property CT As String

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ

    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]

    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    ' other properties
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
