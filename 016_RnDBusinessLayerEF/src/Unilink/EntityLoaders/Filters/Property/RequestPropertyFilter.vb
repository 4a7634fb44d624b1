' Turns text filters on request header fields into typed filter calls on the matching request
' record columns. The shared constructor builds one lookup table, once per type. Each key is the
' localized name of a RequestHeaderDTO property. Each value takes an entity loader and the raw
' filter text, converts the text where needed, and calls the loader's string, decimal, date or
' enum handler with the localized name of the RequestRecord property. The overridden
' FilterExpressions property passes this table to the GeneralFilterHandlerBase base type, and
' every instance shares it.
Imports RnD.Common
Imports RnD.Common.Utils
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Unilink.EntityLoaders.Filters.Property
    ''' <summary>
    ''' Holds no instance state of its own. Its behaviour comes entirely from the shared table
    ''' returned by FilterExpressions.
    ''' </summary>
    Class RequestPropertyFilter
        Inherits GeneralFilterHandlerBase(Of RequestRecord)

        ''' <summary>
        ''' Filled only inside the shared constructor. ReadOnly fixes the reference but not the
        ''' contents. Keys are whatever GetLocalizedPropertyName returns for the DTO properties, so
        ''' lookups must use that same localized form.
        ''' </summary>
        Private Shared ReadOnly _sFilterExpressions As Dictionary(Of String, Action(Of IEntityLoaderWithLoaders, String))
        ''' <summary>
        ''' The runtime runs this once, before the type is first used. Dictionary.Add throws on a
        ''' duplicate key, so if two DTO properties produced the same localized name, the type would
        ''' fail to initialize and every later use of the class would throw.
        ''' </summary>
        Shared Sub New()
            _sFilterExpressions = New Dictionary(Of String, Action(Of IEntityLoaderWithLoaders, String))
            ' String entries pass the filter text through unchanged. DTO and record names often
            ' differ, so this table is the only link between them: a filter on ShortDescription
            ' becomes a string filter on the RQ_VALUE column.
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, String)(Function(aValue) aValue.ShortDescription), Sub(aEntityLoader, aValue) aEntityLoader.HandleStringParameter(GetLocalizedPropertyName(Of RequestRecord, String)(Function(y) y.RQ_VALUE), aValue))
            ' Decimal entries parse inside the lambda, so bad text fails when the filter is
            ' applied, not here. Decimal.Parse uses the current culture: "12" gives 12, while text
            ' that is not numeric throws FormatException and Nothing throws ArgumentNullException.
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, Decimal?)(Function(aValue) aValue.TemplateId), Sub(aEntityLoader, aValue) aEntityLoader.HandleDecimalParameter(GetLocalizedPropertyName(Of RequestRecord, Decimal?)(Function(y) y.RT), Decimal.Parse(aValue)))
            ' The key is the type's short description and the column is RT_SHORT_DESC, while the
            ' next-but-one entry maps the type itself to RT_CL. The two are separate filters on
            ' separate columns.
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, String)(Function(aValue) aValue.RequestTemplateTypeShortDescription), Sub(aEntityLoader, aValue) aEntityLoader.HandleStringParameter(GetLocalizedPropertyName(Of RequestRecord, String)(Function(y) y.RT_SHORT_DESC), aValue))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, Decimal?)(Function(aValue) aValue.TemplateVersion), Sub(aEntityLoader, aValue) aEntityLoader.HandleDecimalParameter(GetLocalizedPropertyName(Of RequestRecord, Decimal?)(Function(y) y.RT_VERSION), Decimal.Parse(aValue)))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, String)(Function(aValue) aValue.RequestTemplateType), Sub(aEntityLoader, aValue) aEntityLoader.HandleStringParameter(GetLocalizedPropertyName(Of RequestRecord, String)(Function(y) y.RT_CL), aValue))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, String)(Function(aValue) aValue.Description), Sub(aEntityLoader, aValue) aEntityLoader.HandleStringParameter(GetLocalizedPropertyName(Of RequestRecord, String)(Function(y) y.DESCRIPTION), aValue))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, String)(Function(aValue) aValue.DescriptionDocument), Sub(aEntityLoader, aValue) aEntityLoader.HandleStringParameter(GetLocalizedPropertyName(Of RequestRecord, String)(Function(y) y.DESCR_DOC), aValue))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, Decimal?)(Function(aValue) aValue.DescriptionDocumentVersion), Sub(aEntityLoader, aValue) aEntityLoader.HandleDecimalParameter(GetLocalizedPropertyName(Of RequestRecord, Decimal?)(Function(y) y.DESCR_DOC_VERSION), Decimal.Parse(aValue)))
            ' Date entries use DateTimeOffset.Parse with the current culture. Text with no offset
            ' gets the local time zone's offset, so the same text can select different instants on
            ' servers in different zones.
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, DateTimeOffset?)(Function(aValue) aValue.SamplingDate), Sub(aEntityLoader, aValue) aEntityLoader.HandleDateParameter(GetLocalizedPropertyName(Of RequestRecord, DateTimeOffset?)(Function(y) y.SAMPLING_DATE), DateTimeOffset.Parse(aValue)))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, DateTimeOffset?)(Function(aValue) aValue.CreationDate), Sub(aEntityLoader, aValue) aEntityLoader.HandleDateParameter(GetLocalizedPropertyName(Of RequestRecord, DateTimeOffset?)(Function(y) y.CREATION_DATE), DateTimeOffset.Parse(aValue)))
            ' CreatedBy is filtered as a number, not as a name, so the text must parse as a
            ' decimal.
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, Decimal?)(Function(aValue) aValue.CreatedBy), Sub(aEntityLoader, aValue) aEntityLoader.HandleDecimalParameter(GetLocalizedPropertyName(Of RequestRecord, Decimal?)(Function(y) y.CREATED_BY), Decimal.Parse(aValue)))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, DateTimeOffset?)(Function(aValue) aValue.ExecutionStartDate), Sub(aEntityLoader, aValue) aEntityLoader.HandleDateParameter(GetLocalizedPropertyName(Of RequestRecord, DateTimeOffset?)(Function(y) y.EXEC_START_DATE), DateTimeOffset.Parse(aValue)))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, DateTimeOffset?)(Function(aValue) aValue.ExecutionEndDate), Sub(aEntityLoader, aValue) aEntityLoader.HandleDateParameter(GetLocalizedPropertyName(Of RequestRecord, DateTimeOffset?)(Function(y) y.EXEC_END_DATE), DateTimeOffset.Parse(aValue)))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, DateTimeOffset?)(Function(aValue) aValue.DueDate), Sub(aEntityLoader, aValue) aEntityLoader.HandleDateParameter(GetLocalizedPropertyName(Of RequestRecord, DateTimeOffset?)(Function(y) y.DUE_DATE), DateTimeOffset.Parse(aValue)))
            ' Priority is compared as a decimal. Text such as "2" becomes 2 before reaching
            ' HandleDecimalParameter.
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, Decimal?)(Function(aValue) aValue.Priority), Sub(aEntityLoader, aValue) aEntityLoader.HandleDecimalParameter(GetLocalizedPropertyName(Of RequestRecord, Decimal?)(Function(y) y.PRIORITY), Decimal.Parse(aValue)))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, String)(Function(aValue) aValue.LabelFormat), Sub(aEntityLoader, aValue) aEntityLoader.HandleStringParameter(GetLocalizedPropertyName(Of RequestRecord, String)(Function(y) y.LABEL_FORMAT), aValue))
            ' Date1 to Date5 each map one to one onto DATE1 to DATE5 and all go through the same
            ' date parsing.
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, DateTimeOffset?)(Function(aValue) aValue.Date1), Sub(aEntityLoader, aValue) aEntityLoader.HandleDateParameter(GetLocalizedPropertyName(Of RequestRecord, DateTimeOffset?)(Function(y) y.DATE1), DateTimeOffset.Parse(aValue)))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, DateTimeOffset?)(Function(aValue) aValue.Date2), Sub(aEntityLoader, aValue) aEntityLoader.HandleDateParameter(GetLocalizedPropertyName(Of RequestRecord, DateTimeOffset?)(Function(y) y.DATE2), DateTimeOffset.Parse(aValue)))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, DateTimeOffset?)(Function(aValue) aValue.Date3), Sub(aEntityLoader, aValue) aEntityLoader.HandleDateParameter(GetLocalizedPropertyName(Of RequestRecord, DateTimeOffset?)(Function(y) y.DATE3), DateTimeOffset.Parse(aValue)))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, DateTimeOffset?)(Function(aValue) aValue.Date4), Sub(aEntityLoader, aValue) aEntityLoader.HandleDateParameter(GetLocalizedPropertyName(Of RequestRecord, DateTimeOffset?)(Function(y) y.DATE4), DateTimeOffset.Parse(aValue)))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, DateTimeOffset?)(Function(aValue) aValue.Date5), Sub(aEntityLoader, aValue) aEntityLoader.HandleDateParameter(GetLocalizedPropertyName(Of RequestRecord, DateTimeOffset?)(Function(y) y.DATE5), DateTimeOffset.Parse(aValue)))
            ' This flag and AllowNewSample are plain string filters on ALLOW_ANY_ST and
            ' ALLOW_NEW_SC, unlike the enum-typed flags further down. Their text is matched as
            ' given.
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, String)(Function(aValue) aValue.AllowAnySampleType), Sub(aEntityLoader, aValue) aEntityLoader.HandleStringParameter(GetLocalizedPropertyName(Of RequestRecord, String)(Function(y) y.ALLOW_ANY_ST), aValue))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, String)(Function(aValue) aValue.AllowNewSample), Sub(aEntityLoader, aValue) aEntityLoader.HandleStringParameter(GetLocalizedPropertyName(Of RequestRecord, String)(Function(y) y.ALLOW_NEW_SC), aValue))
            ' The responsible party is filtered by a decimal value on RESPONSIBLE, so the filter
            ' text must be numeric.
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, Decimal?)(Function(aValue) aValue.ResponsibleForHandlingOfRequest), Sub(aEntityLoader, aValue) aEntityLoader.HandleDecimalParameter(GetLocalizedPropertyName(Of RequestRecord, Decimal?)(Function(y) y.RESPONSIBLE), Decimal.Parse(aValue)))
            ' The two counts map onto SC_COUNTER and RQ_COUNTER and are filtered as decimals, so
            ' "3" matches a stored count of 3.
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, Decimal?)(Function(aValue) aValue.NumberOfSamplesAssigned), Sub(aEntityLoader, aValue) aEntityLoader.HandleDecimalParameter(GetLocalizedPropertyName(Of RequestRecord, Decimal?)(Function(y) y.SC_COUNTER), Decimal.Parse(aValue)))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, Decimal?)(Function(aValue) aValue.NumberOfChildRequests), Sub(aEntityLoader, aValue) aEntityLoader.HandleDecimalParameter(GetLocalizedPropertyName(Of RequestRecord, Decimal?)(Function(y) y.RQ_COUNTER), Decimal.Parse(aValue)))
            ' ModifyReason is filtered against LAST_COMMENT, so a filter on the modify reason
            ' searches the last comment text.
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, String)(Function(aValue) aValue.ModifyReason), Sub(aEntityLoader, aValue) aEntityLoader.HandleStringParameter(GetLocalizedPropertyName(Of RequestRecord, String)(Function(y) y.LAST_COMMENT), aValue))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, String)(Function(aValue) aValue.RequestClass), Sub(aEntityLoader, aValue) aEntityLoader.HandleStringParameter(GetLocalizedPropertyName(Of RequestRecord, String)(Function(y) y.RQ_CLASS), aValue))
            ' Enum entries do not parse here. The raw text goes to HandleEnumParameter, typed by
            ' the enum, together with the localized record property name plus "_STR". For example,
            ' LOG_HS is addressed as its localized name followed by "_STR", not as the property
            ' itself.
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, RnD.Common.Enums.NullableBool)(Function(aValue) aValue.LogHistory), Sub(aEntityLoader, aValue) aEntityLoader.HandleEnumParameter(Of Enums.NullableBool)(GetLocalizedPropertyName(Of RequestRecord, Enums.NullableBool)(Function(y) y.LOG_HS) & "_STR", aValue))
            ' Same enum pattern as LogHistory. AllowModify uses the Enums.AllowModify type and
            ' addresses ALLOW_MODIFY with the "_STR" suffix.
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, RnD.Common.Enums.AllowModify)(Function(aValue) aValue.AllowModify), Sub(aEntityLoader, aValue) aEntityLoader.HandleEnumParameter(Of Enums.AllowModify)(GetLocalizedPropertyName(Of RequestRecord, Enums.AllowModify)(Function(y) y.ALLOW_MODIFY) & "_STR", aValue))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, RnD.Common.Enums.NullableBool)(Function(aValue) aValue.Active), Sub(aEntityLoader, aValue) aEntityLoader.HandleEnumParameter(Of Enums.NullableBool)(GetLocalizedPropertyName(Of RequestRecord, Enums.NullableBool)(Function(y) y.ACTIVE) & "_STR", aValue))
            ' Life cycle and its version are separate decimal filters on LC and LC_VERSION.
            ' Filtering one does not constrain the other.
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, Decimal?)(Function(aValue) aValue.LifeCycle), Sub(aEntityLoader, aValue) aEntityLoader.HandleDecimalParameter(GetLocalizedPropertyName(Of RequestRecord, Decimal?)(Function(y) y.LC), Decimal.Parse(aValue)))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, Decimal?)(Function(aValue) aValue.LifeCycleVersion), Sub(aEntityLoader, aValue) aEntityLoader.HandleDecimalParameter(GetLocalizedPropertyName(Of RequestRecord, Decimal?)(Function(y) y.LC_VERSION), Decimal.Parse(aValue)))
            ' Status is filtered numerically against SS, so the text must be a number rather than
            ' a status name.
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, Decimal?)(Function(aValue) aValue.Status), Sub(aEntityLoader, aValue) aEntityLoader.HandleDecimalParameter(GetLocalizedPropertyName(Of RequestRecord, Decimal?)(Function(y) y.SS), Decimal.Parse(aValue)))
            ' AccessRight follows the enum pattern on AR with the "_STR" suffix. As with the other
            ' enum entries, any conversion of the text is left to the loader.
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of RequestHeaderDTO, RnD.Common.Enums.AccessRight)(Function(aValue) aValue.AccessRight), Sub(aEntityLoader, aValue) aEntityLoader.HandleEnumParameter(Of Enums.AccessRight)(GetLocalizedPropertyName(Of RequestRecord, Enums.AccessRight)(Function(y) y.AR) & "_STR", aValue))
        End Sub

        ''' <summary>
        ''' Does nothing. The shared table is already built by the time any instance exists.
        ''' </summary>
        Sub New()

        End Sub

        ''' <summary>
        ''' Overrides the base hook that supplies the name-to-action map used to apply filters for
        ''' this record type.
        ''' </summary>
        Protected Overrides ReadOnly Property FilterExpressions() As Dictionary(Of String, Action(Of IEntityLoaderWithLoaders, String))
            Get
                ' Returns the shared dictionary itself rather than a copy, so any change a caller
                ' makes to it is seen by every instance and every later filter.
                Return _sFilterExpressions
            End Get
        End Property

    End Class
End Namespace
