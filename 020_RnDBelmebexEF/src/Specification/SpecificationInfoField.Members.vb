Imports RnD.Model.EF

Namespace Specification
    ''' <summary>
    ''' The members InfoFieldBase asks of SpecificationInfoField, as RequestInfoField has them for a
    ''' request's info fields.
    ''' </summary>
    Partial Public Class SpecificationInfoField

        Protected Overrides Function GetInfoFieldsForInfoCard(ByVal aInfoCard As SpecificationInfoCardRecord) As List(Of SpecificationInfoItemRecord)
            Return Session.Context.RndvSpIi.Where(Function(x) x.SP = aInfoCard.SP AndAlso x.SP_VERSION = aInfoCard.SP_VERSION AndAlso x.IC = aInfoCard.IC AndAlso x.ICNODE = aInfoCard.ICNODE).ToList()
        End Function

        Protected Overrides Function GetPpsgLayout(ByVal aInfoField As SpecificationInfoItemRecord) As SpecificationInfoItemLayoutRecord
            Return Session.Context.RndvSpIiLy.FirstOrDefault(Function(x) x.SP = aInfoField.SP AndAlso x.SP_VERSION = aInfoField.SP_VERSION AndAlso x.ICNODE = aInfoField.ICNODE AndAlso x.IINODE = aInfoField.IINODE)
        End Function

        ''' <summary>
        ''' The definition's default for the specification's highest version, with no info profile
        ''' value over it (GetInfoFieldDefaultValueForSpec is the specification's own form).
        ''' </summary>
        Protected Overrides Function GetInfoFieldDefaultValue(ByVal aInfoFieldDefinition As RndvIe, ByVal aParentId As Decimal, ByVal aParentTemplateId As Decimal, ByVal aParentTemplateVersion As Decimal) As String
            Dim lVersion = Session.Context.RndvSp.Where(Function(x) x.SP = aParentId).Max(Function(x) x.SP_VERSION)
            Return GetInfoFieldDefaultValueForSpec(aInfoFieldDefinition, New RndvIpIe(), aParentId, lVersion)
        End Function

    End Class
End Namespace
