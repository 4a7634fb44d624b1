' Maps a lifecycle-type lookup row to an entity that carries descriptions, a transfer flag and a
' unique id. The transfer flag is stored as text and exposed in typed form. The constructor starts
' the link collection empty.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports System.Collections.Generic

<ObjectType(121, 25)>
Public Class RndvLcType
    Inherits BaseEntity
    Implements IEntity, ITransferableEntity, IHasSequence, IAssignableToWorkspace, IHasDescriptions

    Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
    Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
    Public Sub New()
        Me.RndvLcLcType = New HashSet(Of RndvLcLcType)
    End Sub

    <EntityKey(1)>
    Public Property LCTYPE As Decimal
    Public Property LCTYPE_VALUE As String

    Private _TRANSFERRED_STR As String
    <Obsolete>
    Public Property TRANSFERRED_STR As String
        Get
            Return _TRANSFERRED_STR
        End Get
        Protected Set(ByVal value As String)
            _TRANSFERRED_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes go through TRANSFERRED_STR and are converted on each access, so the string
    ''' remains the only stored value.
    ''' </summary>
    Public Property TRANSFERRED As NullableBool Implements ITransferableEntity.Transferred
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(TRANSFERRED_STR)
        End Get
        Set(ByVal value As NullableBool)
            TRANSFERRED_STR = value.GetDescription()
        End Set
    End Property
    ''' <summary>
    ''' Implemented as IEntityWithUniqueId.UNIQUE_ID, an interface the class reaches through one of
    ''' its listed interfaces, since it is not named in the Implements clause.
    ''' </summary>
    Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID
    Public Overridable Property RndvLcLcType As ICollection(Of RndvLcLcType)

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
