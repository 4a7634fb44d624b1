Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

' EQ Access Rights
''' <summary>
''' AC table manages access right on EQ. It is managed by an EQ Manager (or by an Admin).
''' </summary>
<RnD.Model.EF.Attributes.HistoryTable(GetType(RndvEqHs))>
Public Class RndvEqAc
    Inherits BaseEntity
    Implements IEntity, IAuditable, IHasAuditableEntity, IAccessRightEntity

    ' Constructor

    Public Sub New()
        ' Every new instance starts with history enabled; code that wants none for it must clear
        ' EnableHistory after construction.
        EnableHistory = True
    End Sub



    ' Properties

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    <EntityKey(1)>
    Public Property EQ As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    Public Property UP As Decimal Implements IAccessRightEntity.UP

    Public Property US As Decimal Implements IAccessRightEntity.US

    Private _AR_STR As String

    ''' <summary>
    ''' Deprecated access right (used for database mapping).
    ''' Use AccessRight property.
    ''' </summary>
    <Obsolete>
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Access right of this entity.
    ''' </summary>
    Public Property AccessRight As AccessRight Implements IAccessRightEntity.AccessRight
        Get
            ' Always read from AR_STR, so the enum reflects the mapped text column; unknown or
            ' empty text is handled by ConvertAccessRight.
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            ' Stores the enum's description text, the form the column holds and ConvertAccessRight
            ' reads back.
            AR_STR = value.GetDescription
        End Set
    End Property


    Private Property mWHAT As String
    ''' <summary>
    ''' Once the backing value holds the Create description, every later assignment is silently
    ''' ignored, so the creation marker stays fixed on this instance.
    ''' </summary>
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Ignore setter if WHAT = CREATE - Not modifiable. See SQL Trigger
            If mWHAT <> RnD.Common.Enums.What.Create.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Returns this same instance, so the audit fields live on the entity itself.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvEq As RndvEq


    ' Other properties
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
