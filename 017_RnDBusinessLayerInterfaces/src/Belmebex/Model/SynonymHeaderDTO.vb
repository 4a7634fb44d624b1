' Models a synonym in two layers: SynonymHeaderDTO carries identity, descriptions, lifecycle,
' status and translations through the same four interfaces as RegulationDTO, and SynonymFullDTO
' inherits all of that and adds the regulations the synonym is linked with. Code that needs only
' header data can take the base type, and a full instance can stand wherever a header is expected.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities

Namespace Belmebex.Model

Public Class SynonymFullDTO
    Inherits SynonymHeaderDTO

    ''' <summary>
    ''' Typed as IEnumerable and never initialised, so it is Nothing until assigned.
    ''' </summary>
    Public Property Regulations As IEnumerable(Of RegulationDTO)

End Class

Public Class SynonymHeaderDTO
    Inherits BaseDTO
    Implements IHasId, IDTOWithLifecycle, IConfigurationalDTOWithTranslations, IAssignableToWorkspaceDTO


#Region "IHasId Implementation"
    Public Property ID As Decimal? Implements IHasId.ID
#End Region
    Public Property ShortDescription As String
    Public Property Description As String

    Public Property LifecycleVersion As System.Nullable(Of Decimal) Implements IDTOWithLifecycle.LifecycleVersion
    Public Property LifeCycleDescription As String

    ''' <summary>
    ''' Reads 0 until set, whereas ID stays Nothing.
    ''' </summary>
    Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID

    ''' <summary>
    ''' Always reports ObjectType.Synonym; assignments are ignored.
    ''' </summary>
    Public Property ObjectType As ObjectType
        Get
            Return ObjectType.Synonym
        End Get
        Set(value As ObjectType)
            ' Read Only
        End Set
    End Property

    Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations
    Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties


    ''' <summary>
    ''' Separate from LifecycleVersion, which together with Status implements IDTOWithLifecycle.
    ''' </summary>
    <MaxRangeDecimal(12, 0)>
    Public Property LifeCycle As System.Nullable(Of Decimal)
    Public Property Status As System.Nullable(Of Decimal) Implements IDTOWithLifecycle.Status
    Public Property Active As NullableBool
    Public Property AllowModify As AllowModify
    Public Property StatusDescription As String
    Public Property StatusStyle1 As String
    Public Property EffectiveFrom As DateTimeOffset?
    Public Property EffectiveTill As DateTimeOffset?
    Public Property LogHistory As NullableBool


End Class
End Namespace
