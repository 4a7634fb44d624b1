#Region "Imports"

Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Attributes
Imports Newtonsoft.Json

#End Region

Namespace Model

    ''' <summary>
    ''' Represents a data transfer object that contains design information for each column.
    ''' </summary>
    Public Class LayoutDetailDTO : Inherits BaseDTO
        Implements IDTOWithSequence, IConfigurationalDTOWithTranslations

#Region "Public members"



#End Region ' Public members

#Region "Properties"

        ''' <summary>
        ''' Gets or sets the layout ID.
        ''' </summary>
        <Required>
        Public Property Layout As Decimal
        ''' <summary>
        ''' The version starts at 1, so a detail built or deserialized without a version still
        ''' carries 1.
        ''' </summary>
        Public Property LayoutVersion As Decimal = 1
        Public Property LayoutType As LayoutType
        Public Property ShortDescription As String

        ''' <summary>
        ''' Gets or sets the sequence.
        ''' </summary>
        Public Property Sequence As Decimal? Implements IDTOWithSequence.Sequence

        ''' <summary>
        ''' Gets or sets the aggregate type.
        ''' </summary>
        Public Property Aggregate As String

        ''' <summary>
        ''' Gets or sets the column identifier.
        ''' </summary>
        Public Property ColumnID As String

        ''' <summary>
        ''' Gets or sets the column type.
        ''' </summary>
        Public Property ColumnType As String

        ''' <summary>
        ''' Gets or sets the column ID description.
        ''' </summary>
        Public Property ColumnIDDescription As String

        ''' <summary>
        ''' Gets or sets the column type description.
        ''' </summary>
        Public Property ColumnTypeDescription As String

        ''' <summary>
        ''' Gets or sets the length.
        ''' </summary>
        Public Property ColumnLength As Decimal

        ''' <summary>
        ''' Gets or sets the order.
        ''' </summary>
        Public Property ColumnOrder As Decimal

        ''' <summary>
        ''' Gets or sets whether to order in ascending order.
        ''' </summary>
        Public Property ColumnAscending As String

        ''' <summary>
        ''' Gets or sets the alignment setting for the column header.
        ''' </summary>
        Public Property ColumnAlignmentHeader As Alignment

        ''' <summary>
        ''' Gets or sets the alignment setting for the column.
        ''' </summary>
        Public Property ColumnAlignment As Alignment

        ''' <summary>
        ''' Gets or sets whether the column is hidden.
        ''' </summary>
        Public Property ColumnHidden As NullableBool

        ''' <summary>
        ''' Gets or sets whether the column is protected.
        ''' </summary>
        Public Property ColumnProtected As NullableBool

        ''' <summary>
        ''' Gets or sets whether to freeze the column.
        ''' </summary>
        Public Property ColumnFrozen As NullableBool

        ''' <summary>
        ''' Gets or sets whether the column is resizable.
        ''' </summary>
        Public Property ColumnResizable As NullableBool

        ''' <summary>
        ''' Gets or sets whether the column supports filtering.
        ''' </summary>
        Public Property ColumnFilterable As NullableBool

        ''' <summary>
        ''' Gets or sets the display format.
        ''' </summary>
        Public Property DisplayFormat As String

        ''' <summary>
        ''' Gets or sets the display style.
        ''' </summary>
        Public Property DisplayStyle As Decimal?

        ''' <summary>
        ''' Gets or sets the display title.
        ''' </summary>
        Public Property DisplayTitle As String

        ''' <summary>
        ''' Gets or sets the display type.
        ''' </summary>
        Public Property DisplayType As DisplayType

        ''' <summary>
        ''' Gets or sets the display width.
        ''' </summary>
        Public Property DisplayWidth As Decimal?

        ''' <summary>
        ''' Gets or sets the list of dynamic attribute IDs.
        ''' </summary>
        <IgnoreValidation, PreventCustomExport>
        Public Property DynamicAttributeIds As List(Of ParameterDynamicAttributeHeaderDTO)

        ''' <summary>
        ''' Gets or sets the Translatable properties.
        ''' </summary>
        Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations

        ''' <summary>
        ''' Gets or sets the list of localizable propeties Key Value Pair (Key : Property Key , Value : Localized Property)
        ''' </summary>
        Public Property LocalizableProperties As List(Of Global.RnD.Common.Utilities.CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties
#Region "Exportable Computed Properties"

        ''' <summary>
        ''' The computed values are re-derived from ColumnID on every read. JsonIgnore keeps them
        ''' out of serialized output, so serializing does not call getters that throw on a missing
        ''' "@" or a Nothing field.
        ''' </summary>
        <JsonIgnore>
        Public ReadOnly Property ComputedTypeId As LayoutColumnId
            Get
                ' ColumnID must not be Nothing. Its text before the first "@" is matched against
                ' the Description attributes of LayoutColumnId, and text with no match gives 0.
                Return GetLayoutTypeId(Me.ColumnID.Split("@")(0))
            End Get
        End Property

        <JsonIgnore>
        Public ReadOnly Property ComputedIdSelector As String
            Get
                ' This returns the second "@" segment, or an empty string when there is none. For
                ' example, "A@B@C" gives "B", and anything after the second "@" is dropped.
                Return If(Me.ColumnID.Split("@").Length > 1, Me.ColumnID.Split("@")(1), String.Empty)
            End Get
        End Property

        <JsonIgnore>
        Public ReadOnly Property ComputedPropertyType As LayoutColumnType
            Get
                Return GetLayoutPropertyType(Me.ColumnType.Split("@")(0))
            End Get
        End Property

        <JsonIgnore>
        Public ReadOnly Property ComputedPropertySelector As String
            Get
                ' Unlike ComputedIdSelector, this has no length check. ColumnType must contain an
                ' "@", or the index is out of range.
                Return Me.ColumnType.Split("@")(1)
            End Get
        End Property

        <JsonIgnore>
        Public ReadOnly Property ComputedTitleUsesConvention As Boolean
            Get
                ' A conventional title starts with "~", contains "@" and ends with "~", for
                ' example "~me@Name~". The match is done with the VB Like operator.
                Return Me.DisplayTitle Like "~*@*~"
            End Get
        End Property

        <JsonIgnore>
        Private ReadOnly Property TitleShouldUseConvention As Boolean
            Get
                ' A title convention is required only for ObjectProperty columns whose selector is
                ' the literal "~ANY~". Every other column uses DisplayTitle as plain text.
                Return Me.ComputedTypeId = LayoutColumnId.ObjectProperty _
                    AndAlso Me.ComputedIdSelector = "~ANY~"
            End Get
        End Property

        <JsonIgnore>
        Public ReadOnly Property ComputedTitleObjectType As ObjectType
            Get
                Dim oObjectType As String
                Dim oResult As ObjectType

                ' The title pattern is checked before splitting, so a conventional column with a
                ' plain title fails with a business message rather than a parse error.
                If TitleShouldUseConvention Then
                    If Not ComputedTitleUsesConvention Then
                        Throw New Global.RnD.Common.Exceptions.BusinessException("Layout title does not use a convention.")
                    End If
                    ' "~me@Name~" gives "~me" from the split and "me" after trimming. The object
                    ' type is compared without regard to case, and "me" is the only accepted
                    ' value.
                    oObjectType = Me.DisplayTitle.Split("@")(0).TrimStart("~")
                    Select Case oObjectType.ToLower
                        Case "me"
                            oResult = ObjectType.Self
                        Case Else
                            Throw New Global.RnD.Common.Exceptions.BusinessException($"Unsupported object type: {oObjectType} in Display Title expression.")
                    End Select
                Else
                    ' When no convention applies, callers get 0 rather than an exception. They
                    ' must check TitleShouldUseConvention-style conditions before trusting the
                    ' result.
                    Return 0
                End If

                Return oResult
            End Get
        End Property

        <JsonIgnore>
        Public ReadOnly Property ComputedTitlePropertySelector As String
            Get
                If TitleShouldUseConvention Then
                    If Not ComputedTitleUsesConvention Then
                        Throw New Global.RnD.Common.Exceptions.BusinessException("Layout title does not use a convention.")
                    End If
                    ' "~me@Name~" gives "Name". Only the second "@" segment is used, with trailing
                    ' "~" removed.
                    Return Me.DisplayTitle.Split("@")(1).TrimEnd("~")
                Else
                    Return Me.DisplayTitle
                End If
            End Get
        End Property

#End Region


#End Region ' Properties

#Region "Private functions"

        ''' <summary>
        ''' The lookup is by exact, case-sensitive Description text. Values are visited in
        ''' Enum.GetValues order, so the first member whose description matches wins.
        ''' </summary>
        Private Function GetLayoutTypeId(aLayoutColumnId As String) As LayoutColumnId
            For Each oType As LayoutColumnId In System.Enum.GetValues(GetType(LayoutColumnId))
                ' Get all the description attributes of the type
                Dim descriptionAttributes = CType(oType.GetType().GetMember(oType.ToString()).SingleOrDefault().GetCustomAttributes(GetType(DescriptionAttribute), False), IEnumerable(Of DescriptionAttribute))

                ' Find one with the specified message
                Dim oDescriptionAttribute = descriptionAttributes.SingleOrDefault(Function(aDescriptionAttribute) aDescriptionAttribute.Description = aLayoutColumnId)

                ' If one found, it exist with the compatible message
                If oDescriptionAttribute IsNot Nothing Then
                    Return oType
                End If
            Next

            ' An unknown prefix is not reported. It silently maps to the enum's zero value.
            Return 0
        End Function

        Private Function GetLayoutPropertyType(aPropertyType As String) As LayoutColumnType
            For Each oType As LayoutColumnType In System.Enum.GetValues(GetType(LayoutColumnType))
                ' Get all the description attributes of the type
                Dim descriptionAttributes = CType(oType.GetType().GetMember(oType.ToString()).SingleOrDefault().GetCustomAttributes(GetType(DescriptionAttribute), False), IEnumerable(Of DescriptionAttribute))

                ' Find one with the specified message
                Dim oDescriptionAttribute = descriptionAttributes.SingleOrDefault(Function(aDescriptionAttribute) aDescriptionAttribute.Description = aPropertyType)

                ' If one found, it exist with the compatible message
                If oDescriptionAttribute IsNot Nothing Then
                    Return oType
                End If
            Next

            ' Nothing converts to the enum's zero value, so this behaves the same as the Return 0
            ' in GetLayoutTypeId.
            Return Nothing
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Represents a data transfer object that contains design information for each column.
    ''' </summary>
    Public Class BomHeaderLayoutDetailDTO : Inherits LayoutDetailDTO


#Region "Properties"

        ''' <summary>
        ''' Null means no position has been set for this BOM header column.
        ''' </summary>
        Public Property POS_X As Decimal?
        Public Property POS_Y As Decimal?

#End Region ' Properties

    End Class

    Public Class LayoutHeaderDTO : Inherits BaseDTO
        Implements IDTOWithLifecycle,
                   ISupportsVersioning,
                   IHasId,
                   IAssignableToWorkspaceDTO

#Region "Public members"

#End Region ' Public members

#Region "Properties"

        ''' <summary>
        ''' Object ID.
        ''' </summary>
        Public Property ID As Decimal? Implements ISupportsVersioning.ObjectId, IHasId.ID

        ''' <summary>
        ''' Gets or sets the version.
        ''' </summary>
        <MaxRangeDecimal(12, 4)>
        Public Property ObjectVersion As Decimal? Implements ISupportsVersioning.ObjectVersion
        ''' <summary>
        ''' Gets or sets the short description.
        ''' </summary>
        Public Property ShortDescription As String

        ''' <summary>
        ''' Gets or sets the layout type.
        ''' </summary>
        Public Property LayoutType As LayoutType

        ''' <summary>
        ''' Lifecycle ID.
        ''' </summary>
        Public Property LifeCycle As Decimal?

        ''' <summary>
        ''' Lifecycle version.
        ''' </summary>
        Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion

        ''' <summary>
        ''' Lifecycle description.
        ''' </summary>
        Public Property LifeCycleDescription As String

        ''' <summary>
        ''' Status.
        ''' </summary>
        Public Property Status As Decimal? Implements IDTOWithLifecycle.Status

        ''' <summary>
        ''' Status description.
        ''' </summary>
        Public Property StatusDescription As String

        ''' <summary>
        ''' Status style.
        ''' </summary>
        Public Property StatusStyle1 As String

        ''' <summary>
        ''' Status is active.
        ''' </summary>
        Public Property Active As NullableBool

        ''' <summary>
        ''' Allow modify.
        ''' </summary>
        Public Property AllowModify As AllowModify

        ''' <summary>
        ''' Effective from.
        ''' </summary>
        Public Property EffectiveFrom As DateTimeOffset?

        ''' <summary>
        ''' Effective till.
        ''' </summary>
        Public Property EffectiveTill As DateTimeOffset?

        ''' <summary>
        ''' Log history.
        ''' </summary>
        Public Property LogHistory As NullableBool

        ''' <summary>
        ''' The type is fixed to LayoutHeader for versioning. It cannot be set from outside.
        ''' </summary>
        Public ReadOnly Overloads Property ObjectType As ObjectType Implements ISupportsVersioning.ObjectType
            Get
                Return ObjectType.LayoutHeader
            End Get
        End Property

        ''' <summary>
        ''' This delegates to GetIdentifier, so any override there changes this value too.
        ''' </summary>
        Public ReadOnly Property UniqueLayoutId As String
            Get
                Return Me.GetIdentifier()
            End Get
        End Property

        Public Overrides Function GetIdentifier() As String
            ' ID 12 with ObjectVersion 3 gives "12_3". A missing ID or version gives an empty
            ' segment, for example "_3". Decimal.ToString keeps the scale and uses the current
            ' culture, so 3 and 3.0 produce different identifiers.
            Return Me.ID.ToString & "_" & Me.ObjectVersion.ToString
        End Function

        ''' <summary>
        ''' This is the workspace object id, kept separately from ID and ObjectVersion.
        ''' </summary>
        Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID

#End Region ' Properties

    End Class


End Namespace
