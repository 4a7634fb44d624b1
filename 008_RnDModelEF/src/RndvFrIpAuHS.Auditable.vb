' Attaches history table and history detail types to RndvFrIpAuLang; ParentEntity returns the
' linked RndvFrIpAu record for auditing.
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvFrHs))> _
<HistoryDetails(GetType(RndvFrIpAuHsDetails))> _
Partial Public Class RndvFrIpAuLang

    Private ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return Me.RndvFrIpAu
        End Get
    End Property
End Class
