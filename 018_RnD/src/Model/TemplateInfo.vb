' Mutable ID and version pair for a template, both nullable, with no logic.
Namespace Model
Public Class TemplateInfo
    Implements Model.ITemplateInfo

    Public Property ID As Decimal? Implements Model.ITemplateInfo.ID

    Public Property Version As Decimal? Implements Model.ITemplateInfo.Version
End Class
End Namespace
