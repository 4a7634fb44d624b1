Imports RnD.Common
Imports RnD.Common.History

''' <summary>
''' This table contains compartments' modification history. It is a list of updated attributes.
''' </summary>
Public Class RndvEnIiCompHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

    ''' <summary>
    ''' Nullable, unlike the other numeric columns, and the only column carrying no interface
    ''' mapping; no property in this class carries an EntityKey attribute.
    ''' </summary>
    Public Property UNIQUE_ID As Decimal?

    ' Constructor

    Public Sub New()

    End Sub

    ' Properties

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ

    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]

    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE

    ''' <summary>
    ''' Each row holds one changed field, with PROPERTY naming it and these two holding its before
    ''' and after text.
    ''' </summary>
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    ' methods

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class
