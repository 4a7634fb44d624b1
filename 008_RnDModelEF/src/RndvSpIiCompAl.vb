' Maps an AL link of an RndvSpIi component, keyed by UNIQUE_ID and AL, and takes part in history
' auditing through the RndvSpIcHs and RndvSpIiHsDetails types named on the class. It reports
' itself as its own AuditableEntity. When no parent is assigned, ParentEntity falls back to the
' RndvSpIi of the linked RndvSpIiComp. WHAT takes new values until it holds the RowNotSaved
' description.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
<HistoryTable(GetType(RndvSpIcHs))> <HistoryDetails(GetType(RndvSpIiHsDetails))>
Partial Public Class RndvSpIiCompAl
    Inherits BaseEntity
    Implements Common.Interfaces.IHasAuditableEntity
    Implements IComplexAuditableEntity


    Private aParent As IAuditable

    Public Property ParentEntity As IAuditable Implements IComplexAuditableEntity.ParentEntity
        Get
            ' With no parent assigned, RndvSpIiComp must be loaded, or this access throws a
            ' NullReferenceException.
            If aParent Is Nothing Then
                Return RndvSpIiComp.RndvSpIi
            End If
            Return aParent
        End Get
        Set(value As IAuditable)
            aParent = value
        End Set
    End Property

    <EntityKey(1)> Public Property UNIQUE_ID() As Decimal
    <EntityKey(2)> Public Property AL() As Decimal
    Public Property IS_DIRECT() As String
    Private Property mWHAT() As String

    ' Keep WHAT db field native to DB
    Property WHAT As String Implements IComplexAuditableEntity.What
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once RowNotSaved is stored, later sets are ignored, so a row marked as not saved
            ' keeps that marker.
            If mWHAT <> Common.Enums.What.RowNotSaved.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property

    Property WHAT_DESCRIPTION As String Implements IAuditable.What_Description
    Property TR_SEQ As Decimal Implements IComplexAuditableEntity.TR_SEQ
    Property EV_SEQ As Decimal Implements IComplexAuditableEntity.EV_SEQ
    Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvSpIiComp() As RndvSpIiComp
    Public Overridable Property RndvAl() As RndvAl

    Public Overrides Function ToString() As String

        Return RnDConnection.GetStringFunction(Me)

    End Function
End Class
