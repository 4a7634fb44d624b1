' Defines two per-language row types for Entity Framework. RndvTkLang holds a short and a long
' description in each language for an RndvTk row. RndvTkDetailsLang holds a display title and a
' default value in each language for an RndvTkDetails row. Each type links to its parent through a
' ForeignKey over its leading key columns and returns that parent through ParentEntity. Each also
' returns itself as the auditable entity, and both are tagged with the RndvTkHs history table,
' though each uses a different history-details type.
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
<HistoryTable(GetType(RndvTkHs))>
<HistoryDetails(GetType(RndvTkHsDetails))>
Public Class RndvTkLang
    Inherits BaseEntity
    Implements IHasAuditableEntity
    Implements ILanguageEntity
    Implements IAuditable

    ''' <summary>
    ''' This is an alias over LANG_ID, so code working through ILanguageEntity reads and writes the
    ''' same value, and setting either property changes both.
    ''' </summary>
    Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property
#Region "Parent Entity"
    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return RndvTk
        End Get
    End Property
#End Region

#Region "Properties"
    ''' <summary>
    ''' The numbered EntityKey attributes order the key as TK, VERSION, LANG_ID. The first two are
    ''' the columns the ForeignKey on RndvTk uses, so rows under one parent differ only by LANG_ID.
    ''' </summary>
    <EntityKey(1)>
    Public Property TK As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property LANG_ID As Decimal
    Public Property SHORT_DESC As String
    Public Property DESCRIPTION As String
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once mWHAT holds the description of What.None, this test fails and every later
            ' assignment is dropped, so that value stays. Any other current value is replaced.
            If mWHAT <> Global.RnD.Common.Enums.What.None.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

#End Region
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
    ''' <summary>
    ''' Defaults to True, so history stays on unless a caller turns it off.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    ''' <summary>
    ''' TK and VERSION must match an existing RndvTk row for this navigation to resolve.
    ''' </summary>
    <ForeignKey("TK,VERSION")>
    Public Overridable Property RndvTk As RndvTk
End Class
<HistoryTable(GetType(RndvTkHs))>
<HistoryDetails(GetType(RndvTkDetailsHsDetails))>
Public Class RndvTkDetailsLang
    Inherits BaseEntity
    Implements IHasAuditableEntity
    Implements ILanguageEntity
    Implements IAuditable

    Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property
#Region "Parent Entity"
    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return RndvTkDetails
        End Get
    End Property
#End Region
#Region "Properties"
    ''' <summary>
    ''' The key here runs TK, VERSION, COL_ID, SEQ, LANG_ID, and the first four are the ForeignKey
    ''' columns for RndvTkDetails.
    ''' </summary>
    <EntityKey(1)>
    Public Property TK As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property COL_ID As String
    <EntityKey(4)>
    Public Property SEQ As Decimal
    <EntityKey(5)>
    Public Property LANG_ID As Decimal
    Public Property DSP_TITLE As String
    Public Property DEF_VAL As String
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' This follows the same rule as RndvTkLang: once WHAT equals the What.None
            ' description, further sets are ignored.
            If mWHAT <> Global.RnD.Common.Enums.What.None.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

#End Region

#Region "Public Methods"

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
#End Region
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    <ForeignKey("TK,VERSION,COL_ID,SEQ")>
    Public Overridable Property RndvTkDetails As RndvTkDetails

End Class
