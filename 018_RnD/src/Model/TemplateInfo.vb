Namespace Model
''' <summary>
''' Both keys are nullable and unchecked, so either may be Nothing.
''' </summary>
Public Class TemplateInfo
    Implements Customizations.Interfaces.ITemplateInfo

    Public Property ID As Decimal? Implements Customizations.Interfaces.ITemplateInfo.ID

    Public Property Version As Decimal? Implements Customizations.Interfaces.ITemplateInfo.Version
End Class
End Namespace
