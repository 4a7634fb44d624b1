' Describes a regulation as a configurable, lifecycle-managed, translatable record that can be
' assigned to a workspace, by implementing four contract interfaces on top of BaseDTO. The object
' type is fixed, while identity, lifecycle status, validity window and translations are plain
' settable properties.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities


Namespace Belmebex.Model
Public Class RegulationDTO
    Inherits BaseDTO
    Implements IHasId, IDTOWithLifecycle, IConfigurationalDTOWithTranslations, IAssignableToWorkspaceDTO

#Region "IHasId Implementation"
    Public Property ID As Decimal? Implements IHasId.ID
#End Region

    Public Property ShortDescription As String
    Public Property Description As String
    ''' <summary>
    ''' The getter always yields ObjectType.Regulation and the setter discards its value, so writes
    ''' never change what is reported.
    ''' </summary>
    Public Property ObjectType As ObjectType
        Get
            Return ObjectType.Regulation
        End Get
        Set(value As ObjectType)
            ' Read Only
        End Set
    End Property

#Region "IAssignableToWorkspaceDTO Implementation"
    ''' <summary>
    ''' Non-nullable, so it reads 0 until set, unlike the nullable ID.
    ''' </summary>
    Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID

#Region "IDTOWithLifecycle Implementation"

    Public Property LifecycleVersion As System.Nullable(Of Decimal) Implements IDTOWithLifecycle.LifecycleVersion
    Public Property LifeCycleDescription As String
    Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations
    Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties

    ''' <summary>
    ''' LifeCycle is distinct from LifecycleVersion; only LifecycleVersion and Status fulfil
    ''' IDTOWithLifecycle.
    ''' </summary>
    <MaxRangeDecimal(12, 0)>
    Public Property LifeCycle As System.Nullable(Of Decimal)
    Public Property Status As System.Nullable(Of Decimal) Implements IDTOWithLifecycle.Status
    Public Property Active As NullableBool
    Public Property AllowModify As AllowModify
    Public Property StatusDescription As String
    Public Property StatusStyle1 As String
    ''' <summary>
    ''' Both bounds are nullable, so either side of the validity window may be left unset.
    ''' </summary>
    Public Property EffectiveFrom As DateTimeOffset?
    Public Property EffectiveTill As DateTimeOffset?
    Public Property LogHistory As NullableBool

#End Region

#End Region

End Class
End Namespace
