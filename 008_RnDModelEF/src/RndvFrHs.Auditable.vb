' Attaches history table and history detail types to RndvFrAuLang and exposes its parent for
' auditing.
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvFrHs))> _
<HistoryDetails(GetType(RndvFrAuHsDetails))> _
Partial Public Class RndvFrAuLang
    Private ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return Me.RndvFrAu
        End Get
    End Property
End Class
