' Holds one component header as a data object that shared interfaces can handle generically. The
' same ID is exposed as both the plain identifier and the versioning object id. ObjectVersion, the
' lifecycle fields, Sequence and UNIQUE_ID make it usable by versioning, lifecycle, ordering and
' workspace code. Quantity and percentage display flags appear at three levels: the component
' itself, its group and its function. The class has no logic beyond property defaults and a fixed
' ObjectType.
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes

Namespace Belmebex.Model
    Public Class ComponentHeaderDTO
        Inherits BaseDTO
        Implements IHasId, IDTOWithLifecycle, IConfigurationalDTOWithTranslations, ISupportsVersioning, IDTOWithSequence, IAssignableToWorkspaceDTO

        ''' <summary>
        ''' One property backs both IHasId.ID and ISupportsVersioning.ObjectId, so the two ids can
        ''' never differ.
        ''' </summary>
        Public Property ID As Decimal? Implements IHasId.ID, ISupportsVersioning.ObjectId

        <CustomValidation()>
        Public Property ObjectVersion As Decimal? Implements ISupportsVersioning.ObjectVersion

        <CustomValidation()>
        Public Property ShortDescription As String

        <CustomValidation()>
        Public Property Quantity As Decimal?
        ''' <summary>
        ''' This property is used at BE to optimize calculation Icoob Rollup Chain. If string available, we will use it as it is.
        ''' </summary>
        Public Property StringQuantity As String
        ''' <summary>
        ''' This property is used at BE to optimize calculation Icoob Rollup Chain. If there is absolute quantity set.
        ''' </summary>
        Public Property AbsoluteQuantity As Decimal?

        ''' <summary>
        ''' The component shows its own percentage as NullableBool.Nothing by default, while child
        ''' quantities default to relative (Yes).
        ''' </summary>
        <CustomValidation()>
        Public Property ShowPercent As NullableBool = NullableBool.Nothing

        <CustomValidation()>
        Public Property RelativeChildQuantities As NullableBool = NullableBool.Yes

        Public Property Format As String

        <CustomValidation()>
        Public Property Description As String

        <IgnoreCompare()>
        Public Property Identifier As Decimal

        ''' <summary>
        ''' Only the parent link is nullable, so a header can lack a parent but always has an
        ''' Identifier, which is 0 when unset.
        ''' </summary>
        Public Property ParentIdentifier As Decimal?

        Public Property Sequence As Decimal? Implements IDTOWithSequence.Sequence
        ''' <summary>
        ''' The component's place in its list (ORDER_NUMBER); Nothing sorts first.
        ''' </summary>
        Public Property OrderNumber As Decimal?

        Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion

        Public Property LifeCycleDescription As String

        ''' <summary>
        ''' The workspace interface reads this non-nullable value, which is 0 until it is assigned.
        ''' </summary>
        Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID

        Public Property Declared As Boolean

        ''' <summary>
        ''' The source and reconstitution components are each held as an ID, a version and a short
        ''' description, all set independently.
        ''' </summary>
        Public Property SourceComponentID As Decimal?

        Public Property SourceComponentVersion As Decimal?

        Public Property SourceComponentShortDescription As String

        Public Property ReconstitutionComponentID As Decimal?

        Public Property ReconstitutionComponentVersion As Decimal?

        Public Property ReconstitutionComponentShortDescription As String

        Public Property ReconstitutionFactor As Decimal?

        Public Property SynonymID As Decimal?

        Public Property SynonymDescription As String

        ''' <summary>
        ''' Group and function are each held as an ID plus a name that carries validation, with
        ''' their own display flags further down.
        ''' </summary>
        Public Property GroupID As Decimal?

        <CustomValidation()>
        Public Property GroupName As String

        Public Property FunctionID As Decimal?

        <CustomValidation()>
        Public Property FunctionName As String

        ''' <summary>
        ''' The defaults differ by level. Group percent starts as Nothing but function percent
        ''' starts as Yes, and both relative-quantity flags start as Yes.
        ''' </summary>
        Public Property ShowGroupPercent As NullableBool = NullableBool.Nothing

        Public Property QuantitiesRelativeToGroup As NullableBool = NullableBool.Yes

        Public Property ShowFunctionPercent As NullableBool = NullableBool.Yes

        Public Property QuantitiesRelativeToFunction As NullableBool = NullableBool.Yes

        ''' <summary>
        ''' The versioning interface always sees ICOOB here, whatever the header contains.
        ''' </summary>
        Public ReadOnly Property ObjectType As ObjectType Implements ISupportsVersioning.ObjectType
            Get
                'for now  Funnel will be here for migration, but later should be implemented different 
                'behavior or change at all from icoob to component
                Return ObjectType.ICOOB
            End Get
        End Property

        ''' <summary>
        ''' Neither list is initialised, so both stay Nothing until they are filled.
        ''' </summary>
        Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations

        Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties

        <MaxRangeDecimal(12)> Public Property LifeCycle As Nullable(Of Decimal)

        Public Property Status As Decimal? Implements IDTOWithLifecycle.Status

        Public Property Active As NullableBool

        Public Property AllowModify As AllowModify

        Public Property StatusDescription As String

        Public Property StatusStyle1 As String

        ''' <summary>
        ''' Both bounds are nullable, so either end of the effective period can be left open.
        ''' </summary>
        Public Property EffectiveFrom As DateTimeOffset?

        Public Property EffectiveTill As DateTimeOffset?

        Public Property LogHistory As NullableBool
    End Class
End Namespace
