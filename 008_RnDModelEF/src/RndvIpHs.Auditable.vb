' Sets history table and detail types for RndvIpIePsLang, whose auditing parent is its RndvIpIePs
' record.
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvIpHs))> _
<HistoryDetails(GetType(RndvIpIePsHsDetails))> _
Partial Public Class RndvIpIePsLang

    Private ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return Me.RndvIpIePs
        End Get
    End Property

End Class
