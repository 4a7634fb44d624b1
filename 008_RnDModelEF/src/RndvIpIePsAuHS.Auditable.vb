' Sets history table and detail types for RndvIpIePsAuLang, whose auditing parent is its linked
' RndvIpIePsAu record.
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvIpHs))> _
<HistoryDetails(GetType(RndvIpIePsAuHsDetails))> _
Partial Public Class RndvIpIePsAuLang

    Private ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return Me.RndvIpIePsAu
        End Get
    End Property

End Class
