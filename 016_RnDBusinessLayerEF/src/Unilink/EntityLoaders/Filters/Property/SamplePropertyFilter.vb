' Translates text filter values into typed filter calls on an entity loader, one filter per sample
' header field. The shared dictionary is keyed by the localized name of a SampleHeaderDTO
' property. Each entry holds an action that takes a loader and the raw filter text. The action
' turns the text into the right type and passes it, along with the localized name of the matching
' SampleSequenceRecord column, to the loader's string, decimal, date or enum handler. The table is
' filled once by the shared constructor and handed to the base class through the overridden
' FilterExpressions property.
Imports RnD.Common.Utils
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Unilink.EntityLoaders.Filters.Property
  ''' <summary>
  ''' Holds only the static filter table; it keeps no per-instance state.
  ''' </summary>
  Class SamplePropertyFilter
    Inherits GeneralFilterHandlerBase(Of SampleSequenceRecord)
    ''' <summary>
    ''' Every instance shares this one table. Keys are DTO property names as returned by
    ''' GetLocalizedPropertyName, and values run lazily, only when a filter with that key is
    ''' applied.
    ''' </summary>
    Private Shared ReadOnly _sFilterExpressions As New Dictionary(Of String, Action(Of IEntityLoaderWithLoaders, String))

    ''' <summary>
    ''' Runs once, before the first use of the class. Dictionary.Add throws on a duplicate key, so
    ''' two DTO properties that resolve to the same localized name would make the type initializer
    ''' fail, and every later use of the class would then throw TypeInitializationException. The
    ''' order of the Add calls does not affect lookups.
    ''' </summary>
    Shared Sub New()
            ' String filters pass the raw text through unchanged. Any matching rules, such as
            ' wildcards or equality, belong to HandleStringParameter and not to this table.
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, String)(Function(aValue) aValue.CodeMask), Sub(aEntityLoader, aValue) aEntityLoader.HandleStringParameter(GetLocalizedPropertyName(Of SampleSequenceRecord, String)(Function(y) y.SC_VALUE), aValue))
            ' Decimal filters parse the text with Decimal.Parse(String), which uses the current
            ' culture. For example, "12.5" reads as twelve and a half under a culture that uses a
            ' dot as the decimal separator. Non-numeric text throws FormatException and Nothing
            ' throws ArgumentNullException, both raised when the action runs rather than at
            ' registration. The generic type arguments only need to match each lambda's property
            ' type, so a nullable DTO property can map to a non-nullable record column, as it does
            ' here.
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, Decimal?)(Function(aValue) aValue.ID), Sub(aEntityLoader, aValue) aEntityLoader.HandleDecimalParameter(GetLocalizedPropertyName(Of SampleSequenceRecord, Decimal)(Function(y) y.SC), System.Decimal.Parse(aValue)))
            ' From this entry on, the DTO key name and the record column name differ. This table
            ' is the only place that links the two, so renaming either property changes the key or
            ' the column that the loader receives.
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, Decimal?)(Function(aValue) aValue.TemplateId), Sub(aEntityLoader, aValue) aEntityLoader.HandleDecimalParameter(GetLocalizedPropertyName(Of SampleSequenceRecord, Decimal?)(Function(y) y.ST), System.Decimal.Parse(aValue)))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, String)(Function(aValue) aValue.TemplateShortDescription), Sub(aEntityLoader, aValue) aEntityLoader.HandleStringParameter(GetLocalizedPropertyName(Of SampleSequenceRecord, String)(Function(y) y.ST_SHORT_DESC), aValue))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, Decimal?)(Function(aValue) aValue.TemplateVersion), Sub(aEntityLoader, aValue) aEntityLoader.HandleDecimalParameter(GetLocalizedPropertyName(Of SampleSequenceRecord, Decimal?)(Function(y) y.ST_VERSION), System.Decimal.Parse(aValue)))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, Decimal?)(Function(aValue) aValue.SampleContext), Sub(aEntityLoader, aValue) aEntityLoader.HandleDecimalParameter(GetLocalizedPropertyName(Of SampleSequenceRecord, Decimal?)(Function(y) y.CONTEXT), System.Decimal.Parse(aValue)))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, String)(Function(aValue) aValue.Description), Sub(aEntityLoader, aValue) aEntityLoader.HandleStringParameter(GetLocalizedPropertyName(Of SampleSequenceRecord, String)(Function(y) y.DESCRIPTION), aValue))
            ' Follows the same pattern as ID: a Decimal? DTO property is mapped to a non-nullable
            ' Decimal record column.
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, Decimal?)(Function(aValue) aValue.ShelfLifeValue), Sub(aEntityLoader, aValue) aEntityLoader.HandleDecimalParameter(GetLocalizedPropertyName(Of SampleSequenceRecord, Decimal)(Function(y) y.SHELF_LIFE_VAL), System.Decimal.Parse(aValue)))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, String)(Function(aValue) aValue.ShelfLifeUnit), Sub(aEntityLoader, aValue) aEntityLoader.HandleStringParameter(GetLocalizedPropertyName(Of SampleSequenceRecord, String)(Function(y) y.SHELF_LIFE_UNIT), aValue))
            ' Date filters use DateTimeOffset.Parse(String) under the current culture. When the
            ' text carries no offset, the local time zone's offset is assumed, so the same text
            ' can produce different instants on servers in different zones. Text that cannot be
            ' parsed throws FormatException.
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, DateTimeOffset?)(Function(aValue) aValue.SamplingDate), Sub(aEntityLoader, aValue) aEntityLoader.HandleDateParameter(GetLocalizedPropertyName(Of SampleSequenceRecord, DateTimeOffset?)(Function(y) y.SAMPLING_DATE), System.DateTimeOffset.Parse(aValue)))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, DateTimeOffset?)(Function(aValue) aValue.CreationDate), Sub(aEntityLoader, aValue) aEntityLoader.HandleDateParameter(GetLocalizedPropertyName(Of SampleSequenceRecord, DateTimeOffset?)(Function(y) y.CREATION_DATE), System.DateTimeOffset.Parse(aValue)))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, Decimal?)(Function(aValue) aValue.CreatedBy), Sub(aEntityLoader, aValue) aEntityLoader.HandleDecimalParameter(GetLocalizedPropertyName(Of SampleSequenceRecord, Decimal?)(Function(y) y.CREATED_BY), System.Decimal.Parse(aValue)))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, Decimal?)(Function(aValue) aValue.Priority), Sub(aEntityLoader, aValue) aEntityLoader.HandleDecimalParameter(GetLocalizedPropertyName(Of SampleSequenceRecord, Decimal?)(Function(y) y.PRIORITY), System.Decimal.Parse(aValue)))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, String)(Function(aValue) aValue.LabelFormat), Sub(aEntityLoader, aValue) aEntityLoader.HandleStringParameter(GetLocalizedPropertyName(Of SampleSequenceRecord, String)(Function(y) y.LABEL_FORMAT), aValue))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, String)(Function(aValue) aValue.DescriptionDocument), Sub(aEntityLoader, aValue) aEntityLoader.HandleStringParameter(GetLocalizedPropertyName(Of SampleSequenceRecord, String)(Function(y) y.DESCR_DOC), aValue))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, Decimal?)(Function(aValue) aValue.DescriptionDocumentVersion), Sub(aEntityLoader, aValue) aEntityLoader.HandleDecimalParameter(GetLocalizedPropertyName(Of SampleSequenceRecord, Decimal?)(Function(y) y.DESCR_DOC_VERSION), System.Decimal.Parse(aValue)))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, Decimal?)(Function(aValue) aValue.Study), Sub(aEntityLoader, aValue) aEntityLoader.HandleDecimalParameter(GetLocalizedPropertyName(Of SampleSequenceRecord, Decimal?)(Function(y) y.SD), System.Decimal.Parse(aValue)))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, DateTimeOffset?)(Function(aValue) aValue.Date1), Sub(aEntityLoader, aValue) aEntityLoader.HandleDateParameter(GetLocalizedPropertyName(Of SampleSequenceRecord, DateTimeOffset?)(Function(y) y.DATE1), System.DateTimeOffset.Parse(aValue)))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, DateTimeOffset?)(Function(aValue) aValue.Date2), Sub(aEntityLoader, aValue) aEntityLoader.HandleDateParameter(GetLocalizedPropertyName(Of SampleSequenceRecord, DateTimeOffset?)(Function(y) y.DATE2), System.DateTimeOffset.Parse(aValue)))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, DateTimeOffset?)(Function(aValue) aValue.Date3), Sub(aEntityLoader, aValue) aEntityLoader.HandleDateParameter(GetLocalizedPropertyName(Of SampleSequenceRecord, DateTimeOffset?)(Function(y) y.DATE3), System.DateTimeOffset.Parse(aValue)))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, DateTimeOffset?)(Function(aValue) aValue.Date4), Sub(aEntityLoader, aValue) aEntityLoader.HandleDateParameter(GetLocalizedPropertyName(Of SampleSequenceRecord, DateTimeOffset?)(Function(y) y.DATE4), System.DateTimeOffset.Parse(aValue)))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, DateTimeOffset?)(Function(aValue) aValue.Date5), Sub(aEntityLoader, aValue) aEntityLoader.HandleDateParameter(GetLocalizedPropertyName(Of SampleSequenceRecord, DateTimeOffset?)(Function(y) y.DATE5), System.DateTimeOffset.Parse(aValue)))
            ' Enum filters are not parsed here. The raw text goes to HandleEnumParameter(Of
            ' NullableBool), and the column name gets the suffix "_STR" appended, so the loader
            ' receives a name such as ALLOW_ANY_PP_STR rather than the bare column name. How that
            ' suffixed name and the text are interpreted is decided inside the loader.
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, NullableBool)(Function(aValue) aValue.AllowAnyParameterProfile), Sub(aEntityLoader, aValue) aEntityLoader.HandleEnumParameter(Of NullableBool)(GetLocalizedPropertyName(Of SampleSequenceRecord, NullableBool)(Function(y) y.ALLOW_ANY_PP) + "_STR", aValue))
            ' The ModifyReason key filters on the LAST_COMMENT column. This is one of several
            ' entries whose key and column names share no wording.
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, String)(Function(aValue) aValue.ModifyReason), Sub(aEntityLoader, aValue) aEntityLoader.HandleStringParameter(GetLocalizedPropertyName(Of SampleSequenceRecord, String)(Function(y) y.LAST_COMMENT), aValue))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, String)(Function(aValue) aValue.SampleClass), Sub(aEntityLoader, aValue) aEntityLoader.HandleStringParameter(GetLocalizedPropertyName(Of SampleSequenceRecord, String)(Function(y) y.SC_CLASS), aValue))
            ' Uses the same NullableBool handling as ALLOW_ANY_PP, including the "_STR" suffix on
            ' the column name.
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, NullableBool)(Function(aValue) aValue.LogHistory), Sub(aEntityLoader, aValue) aEntityLoader.HandleEnumParameter(Of NullableBool)(GetLocalizedPropertyName(Of SampleSequenceRecord, NullableBool)(Function(y) y.LOG_HS) + "_STR", aValue))
            ' AllowModify is its own enum type, so the enum handler is called with that type
            ' argument instead of NullableBool.
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, AllowModify)(Function(aValue) aValue.AllowModify), Sub(aEntityLoader, aValue) aEntityLoader.HandleEnumParameter(Of AllowModify)(GetLocalizedPropertyName(Of SampleSequenceRecord, AllowModify)(Function(y) y.ALLOW_MODIFY) + "_STR", aValue))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, NullableBool)(Function(aValue) aValue.Active), Sub(aEntityLoader, aValue) aEntityLoader.HandleEnumParameter(Of NullableBool)(GetLocalizedPropertyName(Of SampleSequenceRecord, NullableBool)(Function(y) y.ACTIVE) + "_STR", aValue))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, Decimal?)(Function(aValue) aValue.LifeCycle), Sub(aEntityLoader, aValue) aEntityLoader.HandleDecimalParameter(GetLocalizedPropertyName(Of SampleSequenceRecord, Decimal?)(Function(y) y.LC), System.Decimal.Parse(aValue)))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, Decimal?)(Function(aValue) aValue.LifeCycleVersion), Sub(aEntityLoader, aValue) aEntityLoader.HandleDecimalParameter(GetLocalizedPropertyName(Of SampleSequenceRecord, Decimal?)(Function(y) y.LC_VERSION), System.Decimal.Parse(aValue)))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, Decimal?)(Function(aValue) aValue.Status), Sub(aEntityLoader, aValue) aEntityLoader.HandleDecimalParameter(GetLocalizedPropertyName(Of SampleSequenceRecord, Decimal?)(Function(y) y.SS), System.Decimal.Parse(aValue)))
            ' The enum type is written with Global. so the type arguments bind to the enum in
            ' RnD.Common.Enums. That enum has the same simple name as the DTO property being
            ' selected here. The column name again gets the "_STR" suffix.
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, Global.RnD.Common.Enums.AccessRight)(Function(aValue) aValue.AccessRight), Sub(aEntityLoader, aValue) aEntityLoader.HandleEnumParameter(Of Global.RnD.Common.Enums.AccessRight)(GetLocalizedPropertyName(Of SampleSequenceRecord, Global.RnD.Common.Enums.AccessRight)(Function(y) y.AR) + "_STR", aValue))
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, DateTimeOffset?)(Function(aValue) aValue.ExecutionStartDate), Sub(aEntityLoader, aValue) aEntityLoader.HandleDateParameter(GetLocalizedPropertyName(Of SampleSequenceRecord, DateTimeOffset?)(Function(y) y.EXEC_START_DATE), System.DateTimeOffset.Parse(aValue)))
            ' The last entry registered. Any new filterable header field needs an Add here that
            ' uses the same key style and the handler that matches its type.
            _sFilterExpressions.Add(GetLocalizedPropertyName(Of SampleHeaderDTO, DateTimeOffset?)(Function(aValue) aValue.ExecutionEndDate), Sub(aEntityLoader, aValue) aEntityLoader.HandleDateParameter(GetLocalizedPropertyName(Of SampleSequenceRecord, DateTimeOffset?)(Function(y) y.EXEC_END_DATE), System.DateTimeOffset.Parse(aValue)))
    End Sub

    ''' <summary>
    ''' Overrides the base class member so that GeneralFilterHandlerBase works from this class's
    ''' table.
    ''' </summary>
    Protected Overrides ReadOnly Property FilterExpressions() As Dictionary(Of String, Action(Of IEntityLoaderWithLoaders, String))
      Get
        ' Returns the same shared dictionary instance on every call, so any change made to it by a
        ' caller would affect every instance and every later filter.
        Return _sFilterExpressions
      End Get
    End Property
  End Class
End Namespace
