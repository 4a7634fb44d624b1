''' <summary>
''' Exposes the request template id and version that an implementing object refers to.
''' </summary>
Public Interface IRequestTemplateInformation
    ReadOnly Property RequestTemplate As Decimal
    ReadOnly Property RequestTemplateVersion As Decimal
End Interface
