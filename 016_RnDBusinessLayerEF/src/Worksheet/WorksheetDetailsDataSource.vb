Imports System.Globalization
Imports System.Linq.Expressions
Imports System.Reflection
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.DataReader.Data
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.RnDSuiteGrid
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF

Namespace Worksheet
    Friend Class WorksheetDetailsDataSource
        Inherits BusinessObject

#Region "Property"

        ''' <summary>
        ''' Holds the page built by the last PopulateDto call. Callers read it only through
        ''' WorksheetDetailsDataDTO, which throws while it is Nothing. The WorksheetDetailsData
        ''' setter clears it, so a page never outlives the source data it was built from.
        ''' </summary>
        Private mWorksheetDetailsDataDTO As WorksheetDetailsDataDTO
        ''' <summary>
        ''' Source rows for every page. PopulateDto reads TotalRows and HasCalculatedMethodCells
        ''' through this property. PopulateRowsOfDTO reads Rows through the property and TotalRows
        ''' through the backing field, so both reads see the same object.
        ''' </summary>
        Public Property WorksheetDetailsData As WorksheetDetailsData
            Get
                Return mWorksheetDetailsData
            End Get
            Set(aValue As WorksheetDetailsData)
                ' Setting new data discards the previous DTO, so WorksheetDetailsDataDTO throws
                ' until PopulateDto runs again.
                mWorksheetDetailsDataDTO = Nothing
                mWorksheetDetailsData = aValue
            End Set
        End Property
        ''' <summary>
        ''' Gives callers the page built by PopulateDto. PopulateRowsOfDTO also appends its rows
        ''' through this property, so PopulateDto must assign the new DTO before any row is added,
        ''' or the first Add would throw PopulateDataFailed.
        ''' </summary>
        Friend ReadOnly Property WorksheetDetailsDataDTO() As WorksheetDetailsDataDTO
            Get
                ' Reading before PopulateDto, or after WorksheetDetailsData is replaced, throws
                ' PopulateDataFailed instead of returning Nothing.
                If mWorksheetDetailsDataDTO Is Nothing Then
                    Throw New BusinessException(GetTranslatedException("PopulateDataFailed"))
                End If
                Return mWorksheetDetailsDataDTO
            End Get
        End Property
        ''' <summary>
        ''' Backing field of WorksheetDetailsData. It stays Nothing until the setter runs, which is
        ''' the case PopulateDto rejects with CannotBuildWorksheetDetails before it builds a page.
        ''' </summary>
        Private mWorksheetDetailsData As WorksheetDetailsData

#End Region

#Region "Class definition"

        ''' <summary>
        ''' Property names are taken from lambdas over the entity types, so the keys of the id
        ''' dictionaries follow the entity property names.
        ''' </summary>
        Friend Class EntityIdPropertyNames

            ''' <summary>
            ''' Both holders are built once in the constructor. The read-only properties below
            ''' return the same instances each time, so every caller shares one set of name strings
            ''' for the lifetime of this object.
            ''' </summary>
            Private mMethodIds As Method
            Private mMethodCellIds As MethodCell

            ''' <summary>
            ''' The method-cell holder gets eight names from RndvScMeCell and the method holder gets
            ''' six from RndvScMe, with no cell id or cell node. Each name comes from a lambda over
            ''' the entity property, so renaming an entity property fails the build here instead of
            ''' leaving a stale string key in the id dictionaries.
            ''' </summary>
            Friend Sub New()
                Dim methodCellProperty As New MethodCell()
                Dim methodProperty As New Method

                With methodCellProperty
                    .CellIdProperty = RnD.Common.Utils.GetPropertyName(Of RndvScMeCell, decimal)(Function(x As RndvScMeCell) x.CELL)
                    ' CELLNODE is a nullable decimal on the entity, so the second type argument
                    ' here is Decimal? while the other ids use Decimal.
                    .CellNodeProperty = RnD.Common.Utils.GetPropertyName(Of RndvScMeCell, decimal?)(Function(x As RndvScMeCell) x.CELLNODE)
                    .MethodIdProperty = RnD.Common.Utils.GetPropertyName(Of RndvScMeCell, decimal)(Function(x As RndvScMeCell) x.ME)
                    .MethodNodeProperty = RnD.Common.Utils.GetPropertyName(Of RndvScMeCell, decimal)(Function(x As RndvScMeCell) x.MENODE)
                    .ParameterIdProperty = RnD.Common.Utils.GetPropertyName(Of RndvScMeCell, decimal)(Function(x As RndvScMeCell) x.PA)
                    .ParameterNodeProperty = RnD.Common.Utils.GetPropertyName(Of RndvScMeCell, decimal)(Function(x As RndvScMeCell) x.PANODE)
                    .ParameterGroupIdProperty = RnD.Common.Utils.GetPropertyName(Of RndvScMeCell, decimal)(Function(x As RndvScMeCell) x.PG)
                    .ParameterGroupNodeProperty = RnD.Common.Utils.GetPropertyName(Of RndvScMeCell, decimal)(Function(x As RndvScMeCell) x.PGNODE)
                    mMethodCellIds = methodCellProperty
                End With

                With methodProperty
                    .MethodIdProperty = RnD.Common.Utils.GetPropertyName(Of RndvScMe, decimal)(Function(x As RndvScMe) x.ME)
                    .MethodNodeProperty = RnD.Common.Utils.GetPropertyName(Of RndvScMe, Decimal)(Function(x As RndvScMe) x.MENODE)
                    .ParameterIdProperty = RnD.Common.Utils.GetPropertyName(Of RndvScMe, decimal)(Function(x As RndvScMe) x.PA)
                    .ParameterNodeProperty = RnD.Common.Utils.GetPropertyName(Of RndvScMe, decimal)(Function(x As RndvScMe) x.PANODE)
                    .ParameterGroupIdProperty = RnD.Common.Utils.GetPropertyName(Of RndvScMe, decimal)(Function(x As RndvScMe) x.PG)
                    .ParameterGroupNodeProperty = RnD.Common.Utils.GetPropertyName(Of RndvScMe, decimal)(Function(x As RndvScMe) x.PGNODE)
                    mMethodIds = methodProperty
                End With
            End Sub

            ''' <summary>
            ''' Names used as the keys of the six ids on an editable method result cell, which
            ''' PrepareEditableGridCellOfMethod builds. Read-only method property cells use the
            ''' method-cell names instead.
            ''' </summary>
            Friend ReadOnly Property MethodIds As Method
                Get
                    Return mMethodIds
                End Get
            End Property

            ''' <summary>
            ''' Names used as id keys for every method-cell grid cell, and also for read-only method
            ''' property cells. Those property cells therefore carry method-cell key names even
            ''' though they hold method data, with the same six values.
            ''' </summary>
            Friend ReadOnly Property MethodCellIds As MethodCell
                Get
                    Return mMethodCellIds
                End Get
            End Property

            ''' <summary>
            ''' Plain holder of six entity property names: parameter group, parameter and method,
            ''' each with its id and its node.
            ''' </summary>
            Friend Class Method
                Public Property ParameterGroupIdProperty As String
                Public Property ParameterGroupNodeProperty As String
                Public Property ParameterIdProperty As String
                Public Property ParameterNodeProperty As String
                Public Property MethodIdProperty As String
                Public Property MethodNodeProperty As String
            End Class

            ''' <summary>
            ''' Holds the same six names for a method-cell row, plus the cell id and cell node
            ''' names.
            ''' </summary>
            Friend Class MethodCell
                Public Property ParameterGroupIdProperty As String
                Public Property ParameterGroupNodeProperty As String
                Public Property ParameterIdProperty As String
                Public Property ParameterNodeProperty As String
                Public Property MethodIdProperty As String
                Public Property MethodNodeProperty As String
                Public Property CellIdProperty As String
                Public Property CellNodeProperty As String
            End Class

        End Class

#End Region

#Region "Class Members"

        ''' <summary>
        ''' Keys of the extended properties a grid cell carries to the client. Those the client sends
        ''' back are named as the savable cell's properties (NumericValue, RawValue, CommentRequired,
        ''' Equipment, EquipmentVersion).
        ''' </summary>
        Private Const NumericValuePropertyName As String = "NumericValue"
        ''' <summary>
        ''' Key for the raw double value of a method-cell result. The value is read from the VALUE_R
        ''' item and is added only when the editable cell holds the result string.
        ''' </summary>
        Private Const RawValuePropertyName As String = "RawValue"
        ''' <summary>
        ''' Holds the NullableBool converted from the stored comment-required text, not the stored
        ''' text itself.
        ''' </summary>
        Private Const CellCommentRequired As String = "CommentRequired"
        ''' <summary>
        ''' Equipment id and version are copied unchanged from the entity items, for both method and
        ''' method-cell cells. They are added only when the item exists.
        ''' </summary>
        Private Const UsedEquipmentIdPropertyName As String = "Equipment"
        Private Const UsedEquipmentVersionPropertyName As String = "EquipmentVersion"
        ''' <summary>
        ''' Holds a Boolean that is True only when the stored auto-recalc text converts to
        ''' NullableBool.True. Every other result, including False and any unset value, gives False.
        ''' </summary>
        Private Const AutoRecalculatePropertyName As String = "AutoRecalculate"
        ''' <summary>
        ''' Holds the converted CellType enum value, not the stored _STR text.
        ''' </summary>
        Private Const CellTypePropertyName As String = "CellType"
        Private Const CellShortDescriptionPropertyName As String = "CellShortDescription"
        Private Const CellReanalysisPropertyName As String = "Reanalysis"
        ''' <summary>
        ''' Holds the method definition version, taken from the MT_VERSION item of either a method
        ''' item set or a method-cell item set.
        ''' </summary>
        Private Const VersionPropertyName As String = "Version"
        Private Const RadioButtonGroup As String = "RadioButtonGroup"
        ''' <summary>
        ''' Input source and input type are added only to editable method-cell cells that hold the
        ''' result string. The type is converted to the InputType enum; the source is copied as
        ''' stored.
        ''' </summary>
        Private Const MethodCellInputSourcePropertyName As String = "InputSource"
        Private Const MethodCellInputTypePropertyName As String = "InputType"
        ''' <summary>
        ''' Method and sample short descriptions are added to every column-bound method property
        ''' cell. Each is Nothing when its item is missing or DBNull, so the keys are present even
        ''' without values.
        ''' </summary>
        Private Const MethodShortDescriptionPropertyName As String = "MethodShortDescription"
        Private Const MethodSampleShortDescriptionPropertyName As String = "SampleShortDescription"
        ''' <summary>
        ''' True only on the cell that holds the method result string, and False on every other
        ''' method property cell.
        ''' </summary>
        Private Const IsMethodResultPropertyName As String = "IsMethodResult"
        ''' <summary>
        ''' Holds the status-derived editability of the method set. It can be True even when the
        ''' column itself is not editable and the cell ends up read-only.
        ''' </summary>
        Private Const MethodAllowModifyProperty As String = "MethodAllowModify"
        Private Const TrainingModeProperty As String = "TrainingMode"
        ''' <summary>
        ''' Added only when the result would otherwise be editable but the method set lacks a
        ''' competence certificate. It is always added as False.
        ''' </summary>
        Private Const CompetenceCertificationProperty As String = "CompetenceCertification"

        Private Enum WorksheetCellValueFormat
            Formatted
            Raw
        End Enum

        ''' <summary>
        ''' Column list given by the caller. The position of each definition is the n of its Cell{n}
        ''' key, and GetColumnDefinitionPartial searches this list on every cache miss.
        ''' </summary>
        Private mColumnDefinitions As List(Of WorksheetDetailsColumnDefinition)

        ''' <summary>
        ''' Cache of column lookups, keyed by the strings GetColumnDefinitionPartial builds. It
        ''' lives as long as the instance, so it also serves later PopulateDto calls, and it holds
        ''' only keys that found a column.
        ''' </summary>
        Private mColumnIndex As Dictionary(Of String, ColumnDefinitionPartial)
        ''' <summary>
        ''' Supplies the key names written into the Id dictionaries of method and method-cell grid
        ''' cells.
        ''' </summary>
        Private mEntityIdPropertyNames As EntityIdPropertyNames
        ''' <summary>
        ''' Values from a navigation property are keyed by two names joined with a dot: the
        ''' navigation property first, then its field. This key must equal the one the row's item
        ''' dictionaries use, or the value never finds its column and is not taken off the
        ''' without-format list.
        ''' </summary>
        Private ReadOnly mSampleCreatedByProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of SampleSequenceRecord, RndvUs)(Function(x As SampleSequenceRecord) x.RndvUs) & "." & RnD.Common.Utils.GetLocalizedPropertyName(Of SampleSequenceRecord, String)(Function(x As SampleSequenceRecord) x.RndvUs.USERNAME)
        Private ReadOnly mSampleDescriptionProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of SampleSequenceRecord, String)(Function(x As SampleSequenceRecord) x.DESCRIPTION)
        Private ReadOnly mSampleLifeCycleDescriptionProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of SampleSequenceRecord, RndvLc)(Function(x As SampleSequenceRecord) x.RndvLc) & "." & RnD.Common.Utils.GetLocalizedPropertyName(Of SampleSequenceRecord, String)(Function(x As SampleSequenceRecord) x.RndvLc.DESCRIPTION)
        Private ReadOnly mSampleTypeShortDescriptionProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of SampleSequenceRecord, String)(Function(x As SampleSequenceRecord) x.ST_SHORT_DESC)
        Private ReadOnly mStatusDescriptionProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvSs, String)(Function(x As RndvSs) x.DESCRIPTION)
        ''' <summary>
        ''' The status style item never gets a column. The sample and method fillers read it to set
        ''' the Style of the other cells and skip it when they place columns.
        ''' </summary>
        Private ReadOnly mStatusStyleProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvSs, String)(Function(x As RndvSs) x.SS_STYLE1)
        ''' <summary>
        ''' Items for enum-typed properties are looked up under the property name plus "_STR". Their
        ''' values are read as strings and converted with the EdmFunctions converters.
        ''' </summary>
        Private ReadOnly mStatusAllowModifyProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvSs, AllowModify)(Function(x As RndvSs) x.ALLOW_MODIFY) & "_STR"
        ''' <summary>
        ''' Names from RndvScMe are looked up in method item sets, and names from RndvScMeCell in
        ''' method-cell item sets. The same string serves as the dictionary key and as the column
        ''' property name.
        ''' </summary>
        Private ReadOnly mMethodDescriptionProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScMe, String)(Function(x As RndvScMe) x.DESCRIPTION)
        Private ReadOnly mMethodExecutorUsernameProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScMe, RndvUs)(Function(x As RndvScMe) x.RndvUs) & "." & RnD.Common.Utils.GetLocalizedPropertyName(Of SampleSequenceRecord, String)(Function(x As SampleSequenceRecord) x.RndvUs.USERNAME)
        Private ReadOnly mMethodPlannedExecutorProperty As String
        Private ReadOnly mMethodLifeCycleDescriptionProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScMe, RndvLc)(Function(x As RndvScMe) x.RndvLc) & "." & RnD.Common.Utils.GetLocalizedPropertyName(Of SampleSequenceRecord, String)(Function(x As SampleSequenceRecord) x.RndvLc.DESCRIPTION)
        ''' <summary>
        ''' The method result string. It is the only method property that can end up in an editable
        ''' cell.
        ''' </summary>
        Private ReadOnly mMethodValueStringProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScMe, String)(Function(x As RndvScMe) x.VALUE_S)
        ''' <summary>
        ''' The method's double value never gets a column, because FillInMethodProperties filters it
        ''' out. When the result is editable, the value travels with it as NumericValue.
        ''' </summary>
        Private ReadOnly mMethodValueDoubleProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScMe, Double?)(Function(x As RndvScMe) x.VALUE_F)
        Private ReadOnly mMethodFormatProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScMe, String)(Function(x As RndvScMe) x.FORMAT)
        ''' <summary>
        ''' Taken from the method entity, but looked up in method-cell item sets, both by the skip
        ''' list and by GetAutoRecalculateValue.
        ''' </summary>
        Private ReadOnly mMethodAutoRecalcProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScMe, NullableBool)(Function(x As RndvScMe) x.AUTORECALC) & "_STR"
        Private ReadOnly mMethodShortDescriptionProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScMe, String)(Function(x As RndvScMe) x.ME_SHORT_DESC)
        Private ReadOnly mMethodSampleShortDescriptionProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScMe, String)(Function(x As RndvScMe) x.SC_VALUE)
        ''' <summary>
        ''' Result string of a method cell. In an editable cell, only this property gets numeric,
        ''' raw, input and value-list data, and only this property requires a format.
        ''' </summary>
        Private ReadOnly mMethodCellValueStringProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScMeCell, String)(Function(x As RndvScMeCell) x.VALUE_S)
        ''' <summary>
        ''' The double and raw values of a method cell are filtered out of columns by their own
        ''' checks, not by the skip list. When the result is editable, they reach the client as
        ''' NumericValue and RawValue.
        ''' </summary>
        Private ReadOnly mMethodCellValueDoubleProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScMeCell, Double?)(Function(x As RndvScMeCell) x.VALUE_F)
        Private ReadOnly mMethodCellValueRawProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScMeCell, Double?)(Function(x As RndvScMeCell) x.VALUE_R)
        Private ReadOnly mMethodCellFormatProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScMeCell, String)(Function(x As RndvScMeCell) x.FORMAT)
        Private ReadOnly mMethodCellShortDescriptionProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScMeCell, String)(Function(x As RndvScMeCell) x.CELL_SHORT_DESC)
        ''' <summary>
        ''' Reanalysis is on the skip list, so it never gets a column. Its value is still copied
        ''' into the extended properties of every method cell that carries it.
        ''' </summary>
        Private ReadOnly mMethodCellReanalysisProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScMeCell, Decimal)(Function(x As RndvScMeCell) x.REANALYSIS)
        Private ReadOnly mMethodCellTypeProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScMeCell, CellType)(Function(x As RndvScMeCell) x.CELL_TP) & "_STR"
        Private ReadOnly mMethodCellIsProtectedProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScMeCell, ThreeState)(Function(x As RndvScMeCell) x.IS_PROTECTED) & "_STR"
        Private ReadOnly mMethodCellIsHiddenProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScMeCell, ThreeState)(Function(x As RndvScMeCell) x.HIDDEN) & "_STR"
        ''' <summary>
        ''' The item is looked up under its _STR key but is never converted to NullableBool.
        ''' FillInMethodProperties compares its text directly.
        ''' </summary>
        Private ReadOnly mMethodResultEditablePropery As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScMe, NullableBool)(Function(x As RndvScMe) x.ME_RESULT_EDITABLE) & "_STR"
        ''' <summary>
        ''' Taken from the method entity, but also looked up in method-cell item sets. There it is
        ''' skipped as a column and copied into the Version extended property.
        ''' </summary>
        Private ReadOnly mMethodDefinitionVersionProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScMe, Decimal?)(Function(x As RndvScMe) x.MT_VERSION)
        Private ReadOnly mMethodCellRadioButtonGroupProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScMeCell, String)(Function(x As RndvScMeCell) x.RADIO_BUTTON_GROUP)
        Private ReadOnly mMethodCellCommentRequired As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScMeCell, NullableBool)(Function(x As RndvScMeCell) x.COMMENT_REQUIRED) & "_STR"
        Private ReadOnly mMethodUsedEquipmentId As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScMe, Decimal?)(Function(x As RndvScMe) x.EQ)
        Private ReadOnly mMethodUsedEquipmentVersion As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScMe, Decimal?)(Function(x As RndvScMe) x.EQ_VERSION)
        Private ReadOnly mMethodCellUsedEquipmentId As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScMeCell, Decimal?)(Function(x As RndvScMeCell) x.EQ)
        Private ReadOnly mMethodCellUsedEquipmentVersion As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScMeCell, Decimal?)(Function(x As RndvScMeCell) x.EQ_VERSION)
        ''' <summary>
        ''' The execution end date affects editability, but it is not excluded from columns in
        ''' FillInMethodProperties. A column defined for it shows the date like any other method
        ''' property.
        ''' </summary>
        Private ReadOnly mExecutionEndDateProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScMe, DateTimeOffset?)(Function(x As RndvScMe) x.EXEC_END_DATE)
        ''' <summary>
        ''' Input type and input source names come from RndvScMeCellInput but are looked up in
        ''' method-cell item sets. Both are on the skip list, so they are sent only as extended
        ''' properties.
        ''' </summary>
        Private ReadOnly mMethodCellInputTypeProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScMeCellInput, InputType)(Function(x As RndvScMeCellInput) x.INPUT_TP) & "_STR"
        Private ReadOnly mMethodCellInputSourceProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScMeCellInput, String)(Function(x As RndvScMeCellInput) x.INPUT_SOURCE)
        ''' <summary>
        ''' Properties on this list never get a column of their own. They are used for status and
        ''' format, are carried in the extended properties of the cell, or are dropped. Double and
        ''' raw values are excluded separately.
        ''' </summary>
        Private ReadOnly mMethodCellPropertiestToSkip As List(Of String) = New List(Of String)() _
            From {mStatusStyleProperty, mMethodCellShortDescriptionProperty, mMethodCellTypeProperty, mMethodCellIsProtectedProperty,
                               mMethodCellIsHiddenProperty, mMethodCellFormatProperty, mMethodAutoRecalcProperty, "ValueList",
                               mMethodCellInputSourceProperty, mMethodCellInputTypeProperty, mMethodCellUsedEquipmentId, mMethodCellUsedEquipmentVersion,
                               mMethodDefinitionVersionProperty, "Component", mMethodCellReanalysisProperty}

        ''' <summary>
        ''' Field initializers run in declaration order, so this list and the skip list above must
        ''' stay below every field they name. Placed higher, they would capture Nothing instead of
        ''' the property names.
        ''' </summary>
        Private mPropertiesWithoutFormat As List(Of String) = New List(Of String)() _
            From {mMethodSampleShortDescriptionProperty, mMethodShortDescriptionProperty, mMethodCellShortDescriptionProperty, mMethodDescriptionProperty,
                    mMethodExecutorUsernameProperty, mMethodPlannedExecutorProperty, mMethodLifeCycleDescriptionProperty, mStatusDescriptionProperty,
                    mSampleCreatedByProperty, mSampleDescriptionProperty, mSampleLifeCycleDescriptionProperty, mSampleTypeShortDescriptionProperty
                  }

#End Region

#Region "Class Methods"

        ''' <summary>
        ''' Column indexes are positions in aColumnDefinitions. The list must keep its order and
        ''' size while this instance is used, since both the cell keys and the cached indexes depend
        ''' on it.
        ''' </summary>
        Friend Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aColumnDefinitions As List(Of WorksheetDetailsColumnDefinition), ByVal aEntityIdPropertyNames As EntityIdPropertyNames)
            ' The session passed to the base class is the one whose Context FillInSampleInfoFields
            ' queries for hidden flags.
            MyBase.New(aSession)


            ' Stored by reference, not copied, so the caller's list and this instance share one
            ' object.
            mColumnDefinitions = aColumnDefinitions
            ' Each instance gets a fresh cache, so indexes cached for one column list never serve
            ' another.
            mColumnIndex = New Dictionary(Of String, ColumnDefinitionPartial)()

            mEntityIdPropertyNames = aEntityIdPropertyNames

        End Sub

        ''' <summary>
        ''' Requires WorksheetDetailsData to be set. Each call builds a fresh DTO, so earlier pages
        ''' are not kept. aSkip is the number of rows to skip and aTake the page size.
        ''' </summary>
        Friend Sub PopulateDto(aSkip As Integer, aTake As Integer)
            ' Checked before the DTO is replaced. When this throws, the DTO field keeps whatever
            ' it held before.
            If WorksheetDetailsData Is Nothing Then
                Throw New BusinessException(GetTranslatedException("CannotBuildWorksheetDetails"))
            End If


            ' Total is the row count of the whole data set, not of this page.
            mWorksheetDetailsDataDTO = New WorksheetDetailsDataDTO With {.Total = WorksheetDetailsData.TotalRows, .HasCalculatedMethodCells = WorksheetDetailsData.HasCalculatedMethodCells, .Rows = New List(Of WorksheetDetailsDataDTO.RowDto)()}

            ' Rows are appended to the DTO assigned just above. Each call starts from an empty
            ' Rows list, so only the current page is present afterwards.
            PopulateRowsOfDTO(aSkip, aTake)

        End Sub

        Private Sub PopulateRowsOfDTO(aSkip As Integer, aTake As Integer)
            ' Row numbers are 1-based. Skip 20 and take 10 over 25 rows gives rows 21 to 25. With
            ' aSkip at or beyond the total, the loop does not run and the page is empty.
            Dim lToCount = aSkip + aTake

            ' Clamping only lowers the upper bound; nothing checks for negative input. Skip 0 and
            ' take 50 over 30 rows gives rows 1 to 30. Take 0 makes lToCount equal aSkip, so the
            ' loop does not run and the page is empty.
            If lToCount > mWorksheetDetailsData.TotalRows Then
                lToCount = mWorksheetDetailsData.TotalRows
            End If

            ' Numbers run from aSkip + 1, so skip 0 starts at row 1. Each number becomes one DTO
            ' row, whether or not source data exists for it.
            For lRowNr = aSkip + 1 To lToCount

                ' The row is added before its data is looked up, so a row number without data
                ' still appears as a row of Empty cells.
                Dim lRow = GetNewRow(lRowNr)
                WorksheetDetailsDataDTO.Rows.Add(lRow)

                ' The first data row with this number is used.
                Dim lWorksheetDetailsRow = (From x In WorksheetDetailsData.Rows Where x.RowNr = lRow.RowSeqNumber).FirstOrDefault()
                If lWorksheetDetailsRow IsNot Nothing Then
                    ' A row without data keeps the defaults from GetNewRow: no SampleId,
                    ' FixedPosition No, and every cell NotAvailable.
                    FillInData(lRow, lWorksheetDetailsRow)
                End If
            Next lRowNr

        End Sub

        ''' <summary>
        ''' Creates one cell per column definition, keyed "Cell0" to "Cell{n-1}", all Empty until
        ''' filled. Convert.ToInt32 rounds a fractional row number to the nearest even integer and
        ''' throws OverflowException outside the Int32 range.
        ''' </summary>
        Private Function GetNewRow(aRowNr As Decimal) As WorksheetDetailsDataDTO.RowDto
            ' Every cell starts with status NotAvailable and with no object type, id, value or
            ' format. The fillers later overwrite the cells that have data.
            Dim lCells = New Dictionary(Of String, WorksheetDetailsDataDTO.CellDto)()
            ' With an empty column list the row has no cells. No fill happens then, because every
            ' column lookup returns Nothing before GetGridCell is reached.
            For lCnt As Integer = 0 To mColumnDefinitions.Count - 1
                ' The key format must match the one built in GetGridCell.
                lCells.Add(String.Format("Cell{0}", lCnt), New WorksheetDetailsDataDTO.CellDto With {.Status = RnDSuiteGridCellStatus.NotAvailable})
            Next

            ' RowOrderNumber starts equal to RowSeqNumber, and FixedPosition stays No until row
            ' data is filled in.
            Return New WorksheetDetailsDataDTO.RowDto With {.RowSeqNumber = Convert.ToInt32(aRowNr),
                                                            .RowOrderNumber = Convert.ToInt32(aRowNr),
                                                            .Cells = lCells,
                                                            .FixedPosition = NullableBool.False
                                                           }
        End Function

        ''' <summary>
        ''' SampleId is taken from the first source present, in this order. A row with none of them
        ''' throws NoDataForRow. Sample data is filled first, then method data, then method cells. A
        ''' later write to the same cell index replaces an earlier one.
        ''' </summary>
        Private Sub FillInData(ByVal aRowDto As WorksheetDetailsDataDTO.RowDto, aWorksheetDetailsRow As WorksheetDetailsData.WorksheetDetailsRow)
            ' Single sample objects are tested only for Nothing. List sources must also be
            ' non-empty, and for them the SampleId of the first entry is taken.
            If aWorksheetDetailsRow.SampleProperties IsNot Nothing Then
                aRowDto.SampleId = aWorksheetDetailsRow.SampleProperties.Keys.SampleId
            ElseIf aWorksheetDetailsRow.SampleAttributes IsNot Nothing Then
                aRowDto.SampleId = aWorksheetDetailsRow.SampleAttributes.Keys.SampleId
            ElseIf aWorksheetDetailsRow.SampleInfoFields IsNot Nothing AndAlso aWorksheetDetailsRow.SampleInfoFields.Any() Then
                aRowDto.SampleId = aWorksheetDetailsRow.SampleInfoFields.First().Keys.SampleId
            ElseIf aWorksheetDetailsRow.MethodProperties IsNot Nothing AndAlso aWorksheetDetailsRow.MethodProperties.Any() Then
                aRowDto.SampleId = aWorksheetDetailsRow.MethodProperties.First().Keys.SampleId
            ElseIf aWorksheetDetailsRow.MethodAttributes IsNot Nothing AndAlso aWorksheetDetailsRow.MethodAttributes.Any() Then
                aRowDto.SampleId = aWorksheetDetailsRow.MethodAttributes.First().Keys.SampleId
            ElseIf aWorksheetDetailsRow.MethodCellProperties IsNot Nothing AndAlso aWorksheetDetailsRow.MethodCellProperties.Any() Then
                aRowDto.SampleId = aWorksheetDetailsRow.MethodCellProperties.First().Keys.SampleId
            Else
                ' The row's sequence number fills the message placeholder.
                Throw New BusinessException(String.Format(GetTranslatedException("NoDataForRow"), aRowDto.RowSeqNumber))
            End If

            ' Replaces the No default that GetNewRow set, for every row that has data.
            aRowDto.FixedPosition = aWorksheetDetailsRow.FixedPosition

            FillInSampleData(aRowDto, aWorksheetDetailsRow)

            FillInMethodData(aRowDto, aWorksheetDetailsRow)

            ' Runs last because method cells react to what a grid cell already holds. A cell
            ' already typed MethodCell is blanked. A cell filled earlier by a sample value, method
            ' property or method attribute is simply overwritten.
            FillInMethodCellProperties(aRowDto, aWorksheetDetailsRow)

            ' GetNewRow already set this value. Assigning it again keeps the two numbers equal
            ' after the fill.
            aRowDto.RowOrderNumber = aRowDto.RowSeqNumber

        End Sub

        ''' <summary>
        ''' Styles come only from method properties. Method attributes of a method with no property
        ''' set, or rows without method properties, get an empty style.
        ''' </summary>
        Private Sub FillInMethodData(ByVal aRowDto As WorksheetDetailsDataDTO.RowDto, aWorksheetDetailsRow As WorksheetDetailsData.WorksheetDetailsRow)
            ' Maps the six method keys to that method's status style. Only method properties fill
            ' it; both the property filler and the attribute filler read it.
            Dim lMethodStyles = New Dictionary(Of RnD.BusinessLayer.Interfaces.Model.MethodKeys, String)()

            If aWorksheetDetailsRow.MethodProperties IsNot Nothing Then

                For Each lMethodProperty In aWorksheetDetailsRow.MethodProperties
                    ' A set without a style item adds nothing here. GetMethodStyle then returns an
                    ' empty string for it, unless another set with the same six keys added a
                    ' style.
                    If lMethodProperty.Items.ContainsKey(mStatusStyleProperty) Then
                        ' Duplicates are found by comparing the six key values one by one. For
                        ' repeated keys the first style read is kept.
                        If Not lMethodStyles.Any(Function(x) x.Key.ParameterGroup.Value = lMethodProperty.Keys.ParameterGroupId AndAlso
                                                             x.Key.ParameterGroupNode.Value = lMethodProperty.Keys.ParameterGroupNode AndAlso
                                                             x.Key.Parameter.Value = lMethodProperty.Keys.ParameterId AndAlso
                                                             x.Key.ParameterNode.Value = lMethodProperty.Keys.ParameterNode AndAlso
                                                             x.Key.MethodId.Value = lMethodProperty.Keys.MethodId AndAlso
                                                             x.Key.MethodNode.Value = lMethodProperty.Keys.MethodNode) Then
                            ' The key copies only the six method values and leaves out SampleId.
                            ' Sets with equal method keys therefore share one style entry.
                            lMethodStyles.Add(New RnD.BusinessLayer.Interfaces.Model.MethodKeys() With {.ParameterGroup = lMethodProperty.Keys.ParameterGroupId,
                                                                     .ParameterGroupNode = lMethodProperty.Keys.ParameterGroupNode,
                                                                     .Parameter = lMethodProperty.Keys.ParameterId,
                                                                     .ParameterNode = lMethodProperty.Keys.ParameterNode,
                                                                     .MethodId = lMethodProperty.Keys.MethodId,
                                                                     .MethodNode = lMethodProperty.Keys.MethodNode
                                                                    },
                                              lMethodProperty.Items(mStatusStyleProperty).ToString())
                        End If

                    End If
                Next lMethodProperty
                ' Styles are collected for all sets before any cell is filled, so a set without
                ' its own style property still takes the style of another set with the same keys.
                FillInMethodProperties(aRowDto, aWorksheetDetailsRow.MethodProperties, lMethodStyles)
            End If

            ' Attributes reuse the styles collected above. When the row has no method properties,
            ' the dictionary stays empty and every attribute cell gets an empty style.
            If aWorksheetDetailsRow.MethodAttributes IsNot Nothing Then
                FillInMethodAttributes(aRowDto, aWorksheetDetailsRow.MethodAttributes, lMethodStyles)
            End If

        End Sub

        ''' <summary>
        ''' The sample status style comes only from SampleProperties and is reused for attributes
        ''' and info fields. Without sample properties they get an empty style.
        ''' </summary>
        Private Sub FillInSampleData(ByVal aRowDto As WorksheetDetailsDataDTO.RowDto, aWorksheetDetailsRow As WorksheetDetailsData.WorksheetDetailsRow)
            Dim lStyle As String

            ' Starts empty, so attributes and info fields get an empty style when there is no
            ' sample property set or no style item in it.
            lStyle = ""

            If aWorksheetDetailsRow.SampleProperties IsNot Nothing Then
                If aWorksheetDetailsRow.SampleProperties.Items.ContainsKey(mStatusStyleProperty) Then
                    ' A DBNull style becomes an empty string through ToString.
                    lStyle = aWorksheetDetailsRow.SampleProperties.Items(mStatusStyleProperty).ToString()
                End If
                ' SampleProperties is a single set, unlike the per-method lists, so one style
                ' covers every sample cell of the row.
                FillInSampleProperties(aRowDto, aWorksheetDetailsRow.SampleProperties.Items, lStyle)
            End If

            If aWorksheetDetailsRow.SampleAttributes IsNot Nothing Then
                FillInSampleAttributes(aRowDto, aWorksheetDetailsRow.SampleAttributes.Items, lStyle)
            End If

            If aWorksheetDetailsRow.SampleInfoFields IsNot Nothing Then
                FillInSampleInfoFields(aRowDto, aWorksheetDetailsRow.SampleInfoFields, lStyle)
            End If

        End Sub

        ''' <summary>
        ''' Style, allow-modify, format, numeric value and equipment fields are not placed in
        ''' columns here. Format and numeric value travel with the result cell. Columns are matched
        ''' per method id.
        ''' </summary>
        Private Sub FillInMethodProperties(ByVal aRowDto As WorksheetDetailsDataDTO.RowDto, aPropertiesSets As List(Of MethodProperties), aMethodStyles As Dictionary(Of RnD.BusinessLayer.Interfaces.Model.MethodKeys, String))
            ' Reset to True for each item. It is turned off only for read-only cells whose
            ' property is on the without-format list.
            Dim lShouldApplyFormat As Boolean

            For Each lMethodPropertySet In aPropertiesSets
                ' Looked up per set, so sets belonging to different methods in the same row keep
                ' their own styles.
                Dim lStyle = GetMethodStyle(lMethodPropertySet, aMethodStyles)
                ' Computed once per set from its allow-modify and end-date items, then reused for
                ' every property of that set.
                Dim lObjectEditable = GetObjectEditableValue(lMethodPropertySet.Items)

                ' Every item of the set is a candidate for its own column, except those filtered
                ' out just below.
                For Each lMethodProperty In lMethodPropertySet.Items
                    lShouldApplyFormat = True
                    ' Each excluded item is consumed elsewhere. The style becomes the cell style,
                    ' allow-modify drives editability, format and numeric value go with the
                    ' editable result, and equipment id and version become extended properties.
                    If lMethodProperty.Key <> mStatusStyleProperty AndAlso
                        lMethodProperty.Key <> mStatusAllowModifyProperty AndAlso
                        lMethodProperty.Key <> mMethodFormatProperty AndAlso
                        Not CheckIfValueDoublePropertyOfMethod(lMethodProperty.Key) AndAlso
                        lMethodProperty.Key <> mMethodUsedEquipmentId AndAlso
                        lMethodProperty.Key <> mMethodUsedEquipmentVersion Then

                        ' Passing the method id keys the lookup per method definition. Each method
                        ' in the row can then have its own column for the same property.
                        Dim lLColumnDefinitionPartial As ColumnDefinitionPartial = GetColumnDefinitionPartial(lMethodProperty.Key, ObjectType.Method, lMethodPropertySet.Keys.MethodId)
                        If lLColumnDefinitionPartial IsNot Nothing Then

                            ' A non-editable column makes every property of the set read-only.
                            ' MethodAllowModify below still reports the status-derived value.
                            Dim lMethodCellEditable = lObjectEditable AndAlso lLColumnDefinitionPartial.Editable
                            ' A new dictionary is built for each property. TrainingMode,
                            ' CompetenceCertification and, for the result, NumericValue can then
                            ' be added without clashing with keys from another property.
                            Dim lExtendedProperties = GetAlwaysUsedPropertiesOfMethod(lMethodPropertySet, lMethodProperty.Key)
                            ' Carries the status-based editability, not the column flag.
                            lExtendedProperties.Add(MethodAllowModifyProperty, lObjectEditable)

                            ' check if the method has Result Editable checked
                            Dim lMethodResultEditable As Boolean = False
                            Dim lMethodAnswerAffected As Boolean = False
                            ' Only the result string goes through the result-editable and
                            ' certificate checks. Other properties go straight to the status and
                            ' column test.
                            If CheckIfValueStringPropertyOfMethod(lMethodProperty.Key) Then
                                lMethodAnswerAffected = True
                                ' Only the string "1" counts as set. A missing key or any other
                                ' value keeps the result read-only.
                                If lMethodPropertySet.Items.ContainsKey(mMethodResultEditablePropery) AndAlso lMethodPropertySet.Items(mMethodResultEditablePropery).ToString = "1" Then
                                    lMethodResultEditable = True
                                End If
                            End If

                            Dim lIsValueStringEditable As Boolean = False

                            ' The result is editable only when all of these hold: the status
                            ' allows modification, there is no execution end date, the column is
                            ' editable, result editing is set on the method, and the method set
                            ' has a competence certificate. Without the certificate the cell stays
                            ' read-only and is flagged with CompetenceCertificationProperty =
                            ' False.
                            If lMethodCellEditable Then
                                If lMethodAnswerAffected Then
                                    If lMethodResultEditable Then
                                        If lMethodPropertySet.CompetenceCertificate Then
                                            lIsValueStringEditable = True
                                            ' The training-mode flag is added only when the result
                                            ' is editable.
                                            If lMethodPropertySet.TrainingMode Then
                                                lExtendedProperties.Add(TrainingModeProperty, True)
                                            End If
                                        Else
                                            lExtendedProperties.Add(CompetenceCertificationProperty, False)
                                        End If
                                    End If
                                Else
                                    ' Non-result properties get True here only to be reset just
                                    ' below, because the result string is the only method property
                                    ' that can become editable.
                                    lIsValueStringEditable = True
                                End If
                            End If

                            ' Only editable Method result is allowed to be editable
                            If lMethodProperty.Key <> mMethodValueStringProperty Then
                                lIsValueStringEditable = False
                            End If
                            If lIsValueStringEditable Then
                                ' The editable path builds its ids from the method name set. It
                                ' takes the format from the method's format item and throws
                                ' FormatNotDefined when that item is missing.
                                PrepareEditableGridCellOfMethod(lMethodPropertySet, lMethodProperty.Key, lMethodProperty.Value, aRowDto, lLColumnDefinitionPartial.Index, lStyle, lExtendedProperties)
                            Else
                                ' Read-only method cells are keyed by the method-cell id property
                                ' names, while the editable result uses the method id names. Both
                                ' carry the same six values.
                                Dim lIds = New Dictionary(Of String, Decimal)() From {{mEntityIdPropertyNames.MethodCellIds.ParameterGroupIdProperty, lMethodPropertySet.Keys.ParameterGroupId},
                                                                                      {mEntityIdPropertyNames.MethodCellIds.ParameterGroupNodeProperty, lMethodPropertySet.Keys.ParameterGroupNode},
                                                                                      {mEntityIdPropertyNames.MethodCellIds.ParameterIdProperty, lMethodPropertySet.Keys.ParameterId},
                                                                                      {mEntityIdPropertyNames.MethodCellIds.ParameterNodeProperty, lMethodPropertySet.Keys.ParameterNode},
                                                                                      {mEntityIdPropertyNames.MethodCellIds.MethodIdProperty, lMethodPropertySet.Keys.MethodId},
                                                                                      {mEntityIdPropertyNames.MethodCellIds.MethodNodeProperty, lMethodPropertySet.Keys.MethodNode}
                                                                                     }

                                ' Only read-only method cells consult the without-format list. The
                                ' editable result always applies its format.
                                If mPropertiesWithoutFormat.Contains(lMethodProperty.Key) Then
                                    lShouldApplyFormat = False
                                End If

                                ' Read-only method cells pass the status style and the extended
                                ' properties built above. MethodAllowModify and any
                                ' CompetenceCertification flag still reach the cell even though
                                ' nothing is editable. The format string is empty.
                                PrepareReadOnlyGridCell(aRowDto, lLColumnDefinitionPartial.Index, ObjectType.Method, lStyle, lMethodProperty.Value, lIds, lExtendedProperties, lShouldApplyFormat)
                            End If
                        End If
                    End If
                Next
            Next
        End Sub

        Private Sub FillInSampleProperties(ByVal aRowDto As WorksheetDetailsDataDTO.RowDto, aProperties As Dictionary(Of String, Object), aStyle As String)
            Dim lShouldApplyFormat As Boolean

            For Each lProperty In aProperties
                lShouldApplyFormat = True
                ' Sample properties are always read-only and carry no ids or extended properties.
                ' The status style is used only as the cell style.
                If lProperty.Key <> mStatusStyleProperty Then
                    ' Sample columns are keyed by object type and property name alone, so each
                    ' sample property has at most one column.
                    Dim lLColumnDefinitionPartial As ColumnDefinitionPartial = GetColumnDefinitionPartial(lProperty.Key, ObjectType.Sample)

                    If lLColumnDefinitionPartial IsNot Nothing Then
                        If mPropertiesWithoutFormat.Contains(lProperty.Key) Then
                            lShouldApplyFormat = False
                        End If

                        ' No ids and no extended properties are passed, so these cells carry only
                        ' value, style, status and the format flag.
                        PrepareReadOnlyGridCell(aRowDto, lLColumnDefinitionPartial.Index, ObjectType.Sample, aStyle, lProperty.Value, Nothing, Nothing, lShouldApplyFormat)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Method attributes are always read-only with formatting applied. Columns are matched by
        ''' property name alone, not per method, so with several methods in a row the last set
        ''' written wins.
        ''' </summary>
        Private Sub FillInMethodAttributes(ByVal aRowDto As WorksheetDetailsDataDTO.RowDto, aAttributesSets As List(Of MethodAttrs), aMethodStyles As Dictionary(Of RnD.BusinessLayer.Interfaces.Model.MethodKeys, String))
            For Each lMethodAttributeSet In aAttributesSets
                Dim lStyle As String
                lStyle = GetMethodStyle(lMethodAttributeSet, aMethodStyles)

                For Each lMethodAttribute In lMethodAttributeSet.Items
                    ' Attribute columns are keyed by type and attribute name, with no method id.
                    ' This is why several methods in one row compete for one column.
                    Dim lLColumnDefinitionPartial As ColumnDefinitionPartial = GetColumnDefinitionPartial(lMethodAttribute.Key, ObjectType.MethodAttribute)
                    If lLColumnDefinitionPartial IsNot Nothing Then

                        ' Attribute cells get an empty format and the default format flag True.
                        ' The without-format list is never consulted for them.
                        PrepareReadOnlyGridCell(aRowDto, lLColumnDefinitionPartial.Index, ObjectType.MethodAttribute, lStyle, lMethodAttribute.Value)

                    End If
                Next
            Next
        End Sub

        Private Sub FillInSampleAttributes(ByVal aRowDto As WorksheetDetailsDataDTO.RowDto, aAttributes As Dictionary(Of String, Object), aStyle As String)
            ' Sample attributes go through the generic read-only filler with the sample status
            ' style.
            FillInSampleObjects(aRowDto, aAttributes, ObjectType.SampleAttribute, aStyle)
        End Sub

        Private Sub FillInSampleInfoFields(ByVal aRowDto As WorksheetDetailsDataDTO.RowDto, aInfoFields As List(Of SampleInfoFields), aStyle As String)
            Dim lShouldApplyFormat As Boolean
            Dim lStatus As RnDSuiteGridCellStatus

            ' Each info-field set belongs to one info card. Its keys supply the sample, card and
            ' card node that the hidden-flag query needs.
            For Each lInfoField In aInfoFields
                For Each lCurrentField In lInfoField.Items
                    Dim lInfoFieldId As Decimal
                    lShouldApplyFormat = True
                    ' Every field starts ReadOnly; only the hidden-flag query below can change
                    ' that.
                    lStatus = RnDSuiteGridCellStatus.ReadOnly
                    ' Columns are matched by the field key alone. Fields with the same key on
                    ' different info cards share one column, and the card written last wins.
                    Dim lLColumnDefinitionPartial As ColumnDefinitionPartial = GetColumnDefinitionPartial(lCurrentField.Key, ObjectType.SampleInfoField)

                    If lLColumnDefinitionPartial IsNot Nothing Then
                        If mPropertiesWithoutFormat.Contains(lCurrentField.Key) Then
                            lShouldApplyFormat = False
                        End If

                        ' Info field keys are numeric ids held as text and are parsed with the
                        ' invariant culture. A non-numeric key throws FormatException.
                        lInfoFieldId = Convert.ToDecimal(lCurrentField.Key, CultureInfo.InvariantCulture)

                        ' Runs one database query per shown field, and a matching record must
                        ' exist. Only ThreeState.Yes hides the cell; any other value leaves it
                        ' EditableDisabled.
                        If Session.Context.RndvScIi.FirstOrDefault(Function(x) x.SC = lInfoField.Keys.SampleId AndAlso
                                                                               x.IC = lInfoField.Keys.InfoCardId AndAlso
                                                                               x.ICNODE = lInfoField.Keys.InfoCardNode AndAlso
                                                                               x.II = lInfoFieldId).HIDDEN = ThreeState.Yes Then
                            ' Hidden replaces ReadOnly. The value, style and format flag are still
                            ' written.
                            lStatus = RnDSuiteGridCellStatus.Hidden
                        End If

                        ' Written directly instead of through PrepareReadOnlyGridCell, because the
                        ' status here can be Hidden. Ids and extended properties stay empty.
                        FillInCellValues(aRowDto,
                                         lLColumnDefinitionPartial.Index,
                                         Nothing,
                                         lStatus,
                                         ObjectType.SampleInfoField,
                                         aStyle,
                                         lCurrentField.Value,
                                         "",
                                         Nothing,
                                         lShouldApplyFormat
                                        )
                    End If

                Next
            Next
        End Sub

        ''' <summary>
        ''' Shared read-only filler for dictionary-shaped sample data. It does one column lookup per
        ''' key by object type and key, and turns formatting off only for names on the
        ''' without-format list.
        ''' </summary>
        Private Sub FillInSampleObjects(ByVal aRowDto As WorksheetDetailsDataDTO.RowDto, aObjects As Dictionary(Of String, Object), aObjectType As ObjectType, aStyle As String)
            Dim lShouldApplyFormat As Boolean

            For Each lObject In aObjects
                lShouldApplyFormat = True
                Dim lLColumnDefinitionPartial As ColumnDefinitionPartial = GetColumnDefinitionPartial(lObject.Key, aObjectType)
                If lLColumnDefinitionPartial IsNot Nothing Then

                    If mPropertiesWithoutFormat.Contains(lObject.Key) Then
                        lShouldApplyFormat = False
                    End If

                    PrepareReadOnlyGridCell(aRowDto, lLColumnDefinitionPartial.Index, aObjectType, aStyle, lObject.Value, Nothing, Nothing, lShouldApplyFormat)
                End If

            Next
        End Sub

        Private Sub FillInMethodCellProperties(ByVal aRowDto As WorksheetDetailsDataDTO.RowDto, aWorksheetDetailsRow As WorksheetDetailsData.WorksheetDetailsRow)
            ' MethodCellProperties must not be Nothing here, because FillInData calls this for
            ' every row that has data.
            For Each lMethodCellPropertySet In aWorksheetDetailsRow.MethodCellProperties
                ' Editability comes from the parent method set in the same row and is worked out
                ' once per cell set. It is False for calculated cells.
                Dim lObjectEditable = GetObjectEditableValue(aWorksheetDetailsRow, lMethodCellPropertySet)

                For Each lMethodCellProperty In lMethodCellPropertySet.Items
                    ' The skip list, the double value and the raw value are filtered out first. A
                    ' set whose items are all filtered never needs a short description.
                    If Not mMethodCellPropertiestToSkip.Contains(lMethodCellProperty.Key) AndAlso Not CheckIfValueDoublePropertyOfCell(lMethodCellProperty.Key) AndAlso Not CheckIfValueRawPropertyOfCell(lMethodCellProperty.Key) Then

                        ' A set without a short description stops the whole page load, because the
                        ' column lookup below is keyed by it.
                        If Not lMethodCellPropertySet.Items.ContainsKey(mMethodCellShortDescriptionProperty) Then
                            Throw New BusinessException("Method cell cannot be loaded into Worksheet details grid without its short description.")
                        End If

                        ' The short description becomes text through ToString. A DBNull value
                        ' turns into an empty string, which sends the lookup below to the
                        ' type-and-property branch.
                        Dim lMethodCellShortDescription = lMethodCellPropertySet.Items(mMethodCellShortDescriptionProperty).ToString()
                        ' Passing id 0 sends the lookup to the text-id branch, so method-cell
                        ' columns are keyed by cell short description rather than by method id.
                        Dim lLColumnDefinitionPartial As ColumnDefinitionPartial = GetColumnDefinitionPartial(lMethodCellProperty.Key, ObjectType.MethodCell, 0, lMethodCellShortDescription)

                        If lLColumnDefinitionPartial IsNot Nothing Then

                            ' Fetched before writing, so its ObjectType shows whether an earlier
                            ' method cell already claimed this column in this row.
                            Dim lGridCell = GetGridCell(aRowDto, lLColumnDefinitionPartial.Index)
                            ' Method-cell columns are matched by cell short description, so two
                            ' method cells with the same short description in one row compete for
                            ' one column. The second one blanks the cell instead of overwriting
                            ' it. ObjectType stays MethodCell, so every further match on this
                            ' column also ends up here.
                            If (lGridCell.ObjectType = ObjectType.MethodCell) Then
                                ' The grid cell has already been filled by another method cell:
                                ' in this case, the grid cell is reset and disabled
                                ResetAndDisableGridCell(lGridCell)
                            Else

                                Dim lValue As Object = lMethodCellProperty.Value

                                ' These getters throw CellPropertyNotFound when cell type,
                                ' protection or hidden flag is missing, so every set reaching this
                                ' point must carry all three.
                                Dim lCellType As CellType = GetCellType(lMethodCellPropertySet)
                                Dim lIsProtected As ThreeState = GetIsProtected(lMethodCellPropertySet)
                                Dim lIsHidden As ThreeState = GetIsHidden(lMethodCellPropertySet)
                                ' Built anew for each property, so the Add calls further down
                                ' never meet a key left by a previous property of the same set.
                                Dim lExtendedProperties As Dictionary(Of String, Object) = GetAlwaysUsedPropertiesOfMethodCell(lMethodCellPropertySet)

                                Dim lIsEditable As Boolean
                                ' Button, Label and ListCount cells are never editable.
                                ' lObjectEditable is already False for calculated cells.
                                lIsEditable = lObjectEditable AndAlso lCellType <> CellType.Button AndAlso lCellType <> CellType.FixedTextBox AndAlso lCellType <> CellType.ListCount

                                ' A hidden column overrides every editability rule. The cell still
                                ' carries its ids, value and format.
                                If lLColumnDefinitionPartial.Hidden Then
                                    ' Hidden-column cells go through PrepareGridCellWithIds. Even
                                    ' an editable result carries no NumericValue, RawValue or
                                    ' input data there.
                                    PrepareGridCellWithIds(lMethodCellPropertySet, lValue, aRowDto, lLColumnDefinitionPartial.Index, RnDSuiteGridCellStatus.Hidden, lExtendedProperties)
                                Else
                                    If lIsEditable Then
                                        Dim lGridStatus As RnDSuiteGridCellStatus
                                        ' The order of these checks decides the status. Protection
                                        ' wins even over a non-editable column and gives
                                        ' EditableEmbedded. Next, a non-editable column disables
                                        ' the cell. Only after that does a hidden cell become
                                        ' Hidden. A hidden cell that is not editable at all shows
                                        ' as EditableDisabled, not Hidden.
                                        If lIsProtected = ThreeState.Yes Then
                                            ' This branch and the last one both give Editable. The
                                            ' order matters only for whether an unprotected cell
                                            ' becomes ReadOnly or Hidden.
                                            lGridStatus = RnDSuiteGridCellStatus.Editable
                                        ElseIf Not lLColumnDefinitionPartial.Editable Then
                                            lGridStatus = RnDSuiteGridCellStatus.ReadOnly
                                        ElseIf lIsHidden = ThreeState.Yes Then
                                            lGridStatus = RnDSuiteGridCellStatus.Hidden
                                        Else
                                            lGridStatus = RnDSuiteGridCellStatus.Editable
                                        End If

                                        ' Only this path adds numeric, raw, input and value-list
                                        ' data, and only when the property is the result string.
                                        PrepareEditableGridCellOfMethodCell(lMethodCellPropertySet, lMethodCellProperty.Key, lValue, aRowDto, lLColumnDefinitionPartial.Index, lGridStatus, lExtendedProperties)
                                    Else
                                        ' Non-editable cells keep their ids and optional format.
                                        ' They get ReadOnly whatever their hidden flag is.
                                        PrepareGridCellWithIds(lMethodCellPropertySet, lValue, aRowDto, lLColumnDefinitionPartial.Index, RnDSuiteGridCellStatus.ReadOnly, lExtendedProperties)
                                    End If

                                End If
                            End If

                        End If

                    End If
                Next

            Next

        End Sub

        ''' <summary>
        ''' Wrapper that fixes status ReadOnly and an empty format. Ids, extended properties and the
        ''' format flag are optional, with no ids, no extended properties and formatting on by
        ''' default.
        ''' </summary>
        Private Sub PrepareReadOnlyGridCell(aRowDto As WorksheetDetailsDataDTO.RowDto, aGridCellIndex As Integer, aObjectType As ObjectType, aStyle As String, aValue As Object,
                                            Optional aIds As Dictionary(Of String, Decimal) = Nothing,
                                            Optional aExtendedProperties As Dictionary(Of String, Object) = Nothing,
                                            Optional aShouldApplyFormat As Boolean = True)

            FillInCellValues(aRowDto, aGridCellIndex, aIds, RnDSuiteGridCellStatus.ReadOnly, aObjectType, aStyle, aValue, "", aExtendedProperties, aShouldApplyFormat)
        End Sub

        ''' <summary>
        ''' Builds the extended properties every column-bound method cell gets. AutoRecalculate and
        ''' CellType are always added; the other entries are added only when their item exists. It
        ''' is called once per property, so each call returns a fresh dictionary.
        ''' </summary>
        Private Function GetAlwaysUsedPropertiesOfMethodCell(aMethodCellProperties As MethodCellProperties) _
                                                    As Dictionary(Of String, Object)

            ' True only when auto-recalc converts to NullableBool.True. Auto-recalc and cell type
            ' must be present or their getters throw; the entries below are optional.
            Dim lReanalysisFrequency = GetAutoRecalculateValue(aMethodCellProperties) = NullableBool.True
            Dim lCellType As CellType = GetCellType(aMethodCellProperties)

            Dim lReturnedProperties As Dictionary(Of String, Object) = New Dictionary(Of String, Object)() From {
                                                                                                    {AutoRecalculatePropertyName, lReanalysisFrequency},
                                                                                                    {CellTypePropertyName, lCellType}
                                                                                                   }

            If aMethodCellProperties.Items.ContainsKey(mMethodCellShortDescriptionProperty) Then
                ' The short description is copied as stored and may be DBNull.
                lReturnedProperties.Add(CellShortDescriptionPropertyName, aMethodCellProperties.Items(mMethodCellShortDescriptionProperty))
            End If

            If aMethodCellProperties.Items.ContainsKey(mMethodCellReanalysisProperty) Then
                lReturnedProperties.Add(CellReanalysisPropertyName, aMethodCellProperties.Items(mMethodCellReanalysisProperty))
            End If

            If aMethodCellProperties.Items.ContainsKey(mMethodCellCommentRequired) Then
                ' The stored string is converted to NullableBool. The other entries are copied as
                ' stored.
                lReturnedProperties.Add(CellCommentRequired, GetCommentRequiredValue(aMethodCellProperties))
            End If

            If aMethodCellProperties.Items.ContainsKey(mMethodDefinitionVersionProperty) Then
                lReturnedProperties.Add(VersionPropertyName, aMethodCellProperties.Items(mMethodDefinitionVersionProperty))
            End If

            If aMethodCellProperties.Items.ContainsKey(mMethodCellUsedEquipmentId) Then
                lReturnedProperties.Add(UsedEquipmentIdPropertyName, aMethodCellProperties.Items(mMethodCellUsedEquipmentId))
            End If

            If aMethodCellProperties.Items.ContainsKey(mMethodCellUsedEquipmentVersion) Then
                lReturnedProperties.Add(UsedEquipmentVersionPropertyName, aMethodCellProperties.Items(mMethodCellUsedEquipmentVersion))
            End If

            ' Component uses the same literal key in the items and in the extended properties, and
            ' it is on the skip list, so it never gets a column.
            If aMethodCellProperties.Items.ContainsKey("Component") Then
                lReturnedProperties.Add("Component", aMethodCellProperties.Items("Component"))
            End If

            If aMethodCellProperties.Items.ContainsKey(mMethodCellRadioButtonGroupProperty) Then
                lReturnedProperties.Add(RadioButtonGroup, aMethodCellProperties.Items(mMethodCellRadioButtonGroupProperty))
            End If

            Return lReturnedProperties
        End Function

        Private Sub PrepareEditableGridCellOfMethodCell(aMethodCellProperties As MethodCellProperties,
                                                        aPropertyName As String,
                                                        aPropertyValue As Object,
                                                        aRowDto As WorksheetDetailsDataDTO.RowDto,
                                                        aGridCellIndex As Integer,
                                                        aCellStatus As RnDSuiteGridCellStatus,
                                                        aExtendedProperties As Dictionary(Of String, Object)
                                                       )
            Dim lValueDouble As Double?
            Dim lValueRaw As Double?
            Dim lFormat As String
            Dim lShouldApplyFormat As Boolean

            ' Defaults for a property that is not the result: no numeric value, an empty format
            ' and formatting on.
            lValueDouble = Nothing
            lFormat = ""
            lShouldApplyFormat = True

            ' Only the result property gets numeric, raw, input and value-list data, and only it
            ' requires a format. Any other editable property is filled with an empty format.
            If CheckIfValueStringPropertyOfCell(aPropertyName) Then
                ' A missing or DBNull double item gives Nothing. A present value is converted with
                ' the invariant culture.
                lValueDouble = GetValueDoublePropertyOfCell(aMethodCellProperties.Items)
                ' None of the keys added in this block come from
                ' GetAlwaysUsedPropertiesOfMethodCell, so these Add calls do not collide with its
                ' entries.
                aExtendedProperties.Add(NumericValuePropertyName, lValueDouble)

                lValueRaw = GetValueRawPropertyOfCell(aMethodCellProperties.Items)
                ' The raw value follows the same rules as the numeric value: Nothing when the item
                ' is missing or DBNull.
                aExtendedProperties.Add(RawValuePropertyName, lValueRaw)

                If aMethodCellProperties.Items.ContainsKey(mMethodCellInputSourceProperty) Then
                    aExtendedProperties.Add(MethodCellInputSourcePropertyName, aMethodCellProperties.Items(mMethodCellInputSourceProperty))
                End If

                If aMethodCellProperties.Items.ContainsKey(mMethodCellInputTypeProperty) Then
                    ' The stored text goes through ConvertInputType before it is sent, unlike the
                    ' input source, which is copied as stored.
                    Dim lInputType As InputType = Global.RnD.Model.EF.Enums.EdmFunctions.ConvertInputType(aMethodCellProperties.Items(mMethodCellInputTypeProperty).ToString())
                    aExtendedProperties.Add(MethodCellInputTypePropertyName, lInputType)
                End If

                ' The value list and its type are passed through unchanged. ValueList is on the
                ' skip list, so it never gets a column of its own.
                If aMethodCellProperties.Items.ContainsKey("ValueList") Then
                    aExtendedProperties.Add("ValueList", aMethodCellProperties.Items("ValueList"))
                End If

                If aMethodCellProperties.Items.ContainsKey("ValueListType") Then
                    aExtendedProperties.Add("ValueListType", aMethodCellProperties.Items("ValueListType"))
                End If

                If aMethodCellProperties.Items.ContainsKey(mMethodCellFormatProperty) Then
                    ' For the result, a present format item sets the cell format. Without it the
                    ' load stops, so every editable result needs a format.
                    lFormat = aMethodCellProperties.Items(mMethodCellFormatProperty).ToString()
                Else
                    ' A result without a format stops the load with FormatNotDefined, naming the
                    ' full key of the cell.
                    Throw New BusinessException(String.Format(GetTranslatedException("FormatNotDefined"), aRowDto.SampleId, aMethodCellProperties.Keys.ParameterGroupId, aMethodCellProperties.Keys.ParameterGroupNode, aMethodCellProperties.Keys.ParameterId, aMethodCellProperties.Keys.ParameterNode, aMethodCellProperties.Keys.MethodId, aMethodCellProperties.Keys.MethodNode, aMethodCellProperties.Keys.CellId))
                End If

            End If

            ' Seven ids: the six method keys plus the cell id, under the method-cell name set. The
            ' cell node is not included.
            Dim lIds = New Dictionary(Of String, Decimal)() From {{mEntityIdPropertyNames.MethodCellIds.ParameterGroupIdProperty, aMethodCellProperties.Keys.ParameterGroupId},
                                                                  {mEntityIdPropertyNames.MethodCellIds.ParameterGroupNodeProperty, aMethodCellProperties.Keys.ParameterGroupNode},
                                                                  {mEntityIdPropertyNames.MethodCellIds.ParameterIdProperty, aMethodCellProperties.Keys.ParameterId},
                                                                  {mEntityIdPropertyNames.MethodCellIds.ParameterNodeProperty, aMethodCellProperties.Keys.ParameterNode},
                                                                  {mEntityIdPropertyNames.MethodCellIds.MethodIdProperty, aMethodCellProperties.Keys.MethodId},
                                                                  {mEntityIdPropertyNames.MethodCellIds.MethodNodeProperty, aMethodCellProperties.Keys.MethodNode},
                                                                  {mEntityIdPropertyNames.MethodCellIds.CellIdProperty, aMethodCellProperties.Keys.CellId}
                                                                 }


            ' The without-format list holds descriptive names. An editable property on it is sent
            ' with formatting off.
            If mPropertiesWithoutFormat.Contains(aPropertyName) Then
                lShouldApplyFormat = False
            End If

            ' Method cells get no style. Status styles go only to sample and method cells.
            FillInCellValues(aRowDto, aGridCellIndex, lIds, aCellStatus, ObjectType.MethodCell, Nothing, aPropertyValue, lFormat, aExtendedProperties, lShouldApplyFormat)

        End Sub

        ''' <summary>
        ''' Used for hidden-column and non-editable method cells. The format is optional, and
        ''' formatting is always applied regardless of the without-format list.
        ''' </summary>
        Private Sub PrepareGridCellWithIds(aMethodCellProperties As MethodCellProperties,
                                           aPropertyValue As Object,
                                           aRowDto As WorksheetDetailsDataDTO.RowDto,
                                           aGridCellIndex As Integer,
                                           aGridCellStatus As RnDSuiteGridCellStatus,
                                           aExtendedProperties As Dictionary(Of String, Object))
            Dim lFormat As String

            ' Uses the same seven ids as the editable path, so hidden and read-only method cells
            ' carry the same identity as editable ones.
            Dim lIds = New Dictionary(Of String, Decimal)() From {{mEntityIdPropertyNames.MethodCellIds.ParameterGroupIdProperty, aMethodCellProperties.Keys.ParameterGroupId},
                                                                  {mEntityIdPropertyNames.MethodCellIds.ParameterGroupNodeProperty, aMethodCellProperties.Keys.ParameterGroupNode},
                                                                  {mEntityIdPropertyNames.MethodCellIds.ParameterIdProperty, aMethodCellProperties.Keys.ParameterId},
                                                                  {mEntityIdPropertyNames.MethodCellIds.ParameterNodeProperty, aMethodCellProperties.Keys.ParameterNode},
                                                                  {mEntityIdPropertyNames.MethodCellIds.MethodIdProperty, aMethodCellProperties.Keys.MethodId},
                                                                  {mEntityIdPropertyNames.MethodCellIds.MethodNodeProperty, aMethodCellProperties.Keys.MethodNode},
                                                                  {mEntityIdPropertyNames.MethodCellIds.CellIdProperty, aMethodCellProperties.Keys.CellId}
                                                                 }


            lFormat = ""
            ' Unlike the editable result, a missing format is not an error here. The cell simply
            ' gets an empty format.
            If aMethodCellProperties.Items.ContainsKey(mMethodCellFormatProperty) Then
                lFormat = aMethodCellProperties.Items(mMethodCellFormatProperty).ToString()
            End If

            FillInCellValues(aRowDto, aGridCellIndex, lIds, aGridCellStatus, ObjectType.MethodCell, Nothing, aPropertyValue, lFormat, aExtendedProperties, True)
        End Sub

        ''' <summary>
        ''' Reached only for the method result. The format is mandatory and the cell is always
        ''' Editable.
        ''' </summary>
        Private Sub PrepareEditableGridCellOfMethod(aMethodProperties As MethodProperties,
                                                    aPropertyName As String,
                                                    aPropertyValue As Object,
                                                    aRowDto As WorksheetDetailsDataDTO.RowDto,
                                                    aGridCellIndex As Integer,
                                                    aStyle As String,
                                                    aExtendedProperties As Dictionary(Of String, Object)
                                                   )

            Dim lValueDouble As Double?
            Dim lFormat As String

            lFormat = ""

            ' The numeric value and format are read only for the result string. Its one caller
            ' reaches this method only for the result.
            If CheckIfValueStringPropertyOfMethod(aPropertyName) Then
                lValueDouble = GetValueDoublePropertyOfMethod(aMethodProperties.Items)
                ' NumericValue is added to the dictionary that FillInMethodProperties built for
                ' this property, which has no such key yet.
                aExtendedProperties.Add(NumericValuePropertyName, lValueDouble)

                ' Without a format item the load stops with FormatNotDefined. The message lists
                ' the sample and the six method keys, with no cell id.
                If aMethodProperties.Items.ContainsKey(mMethodFormatProperty) Then
                    lFormat = aMethodProperties.Items(mMethodFormatProperty).ToString()
                Else
                    Throw New BusinessException(String.Format(GetTranslatedException("FormatNotDefined"), aRowDto.SampleId, aMethodProperties.Keys.ParameterGroupId, aMethodProperties.Keys.ParameterGroupNode, aMethodProperties.Keys.ParameterId, aMethodProperties.Keys.ParameterNode, aMethodProperties.Keys.MethodId, aMethodProperties.Keys.MethodNode))
                End If
            End If

            ' Six ids under the method name set, not the method-cell names used for read-only
            ' method cells.
            Dim lIds = New Dictionary(Of String, Decimal)() From {{mEntityIdPropertyNames.MethodIds.ParameterGroupIdProperty, aMethodProperties.Keys.ParameterGroupId},
                                                                  {mEntityIdPropertyNames.MethodIds.ParameterGroupNodeProperty, aMethodProperties.Keys.ParameterGroupNode},
                                                                  {mEntityIdPropertyNames.MethodIds.ParameterIdProperty, aMethodProperties.Keys.ParameterId},
                                                                  {mEntityIdPropertyNames.MethodIds.ParameterNodeProperty, aMethodProperties.Keys.ParameterNode},
                                                                  {mEntityIdPropertyNames.MethodIds.MethodIdProperty, aMethodProperties.Keys.MethodId},
                                                                  {mEntityIdPropertyNames.MethodIds.MethodNodeProperty, aMethodProperties.Keys.MethodNode}
                                                                 }

            ' Status is fixed at Editable and formatting is always on, whatever the without-format
            ' list holds.
            FillInCellValues(aRowDto, aGridCellIndex, lIds, RnDSuiteGridCellStatus.Editable, ObjectType.Method, aStyle, aPropertyValue, lFormat, aExtendedProperties, True)
        End Sub


        ''' <summary>
        ''' IsMethodResult is always present and True only for the result property. Version and
        ''' equipment are copied only when present.
        ''' </summary>
        Private Function GetAlwaysUsedPropertiesOfMethod(aMethodProperties As MethodProperties, aPropertyName As String) _
            As Dictionary(Of String, Object)

            ' Both descriptions are always added, possibly as Nothing, so their keys appear on
            ' every column-bound method property cell.
            Dim lMethodShortDescriptionValueString As String = GetMethodShortDescriptionValueStringPropertyOfMethod(aMethodProperties.Items)
            Dim lMethodSampleShortDescriptionValueString As String = GetMethodSampleShortDescriptionValueStringPropertyOfMethod(aMethodProperties.Items)

            Dim lReturnedProperties = New Dictionary(Of String, Object)() From {{MethodShortDescriptionPropertyName, lMethodShortDescriptionValueString},
                                                                        {MethodSampleShortDescriptionPropertyName, lMethodSampleShortDescriptionValueString}
                                                                       }

            If CheckIfValueStringPropertyOfMethod(aPropertyName) Then
                ' Drives the one difference in extended properties between the result cell and the
                ' other method property cells of the same set.
                lReturnedProperties.Add(IsMethodResultPropertyName, True)
            Else
                lReturnedProperties.Add(IsMethodResultPropertyName, False)
            End If

            ' Version and equipment keys stay absent when their items are missing, unlike the two
            ' descriptions above.
            If aMethodProperties.Items.ContainsKey(mMethodDefinitionVersionProperty) Then
                lReturnedProperties.Add(VersionPropertyName, aMethodProperties.Items(mMethodDefinitionVersionProperty))
            End If

            If aMethodProperties.Items.ContainsKey(mMethodUsedEquipmentId) Then
                lReturnedProperties.Add(UsedEquipmentIdPropertyName, aMethodProperties.Items(mMethodUsedEquipmentId))
            End If

            If aMethodProperties.Items.ContainsKey(mMethodUsedEquipmentVersion) Then
                lReturnedProperties.Add(UsedEquipmentVersionPropertyName, aMethodProperties.Items(mMethodUsedEquipmentVersion))
            End If
            Return lReturnedProperties
        End Function

        ''' <summary>
        ''' Status goes back to Empty. ObjectType, ExtProps and ShouldApplyFormat are left as they
        ''' were.
        ''' </summary>
        Private Sub ResetAndDisableGridCell(aGridCell As WorksheetDetailsDataDTO.CellDto)
            aGridCell.Id = Nothing
            aGridCell.Value = Nothing
            aGridCell.Format = Nothing
            ' NotAvailable is also what GetNewRow gives unfilled cells. A conflicting cell
            ' therefore looks unfilled, except that it keeps its ObjectType and extended
            ' properties.
            aGridCell.Status = RnDSuiteGridCellStatus.NotAvailable
            aGridCell.Style = Nothing
        End Sub

        Private Function GetGridCell(aRowDto As WorksheetDetailsDataDTO.RowDto, aIndex As Integer) As WorksheetDetailsDataDTO.CellDto
            ' Must build the same Cell{n} key as GetNewRow, or every lookup misses.
            Dim lIndexStr As String = String.Format("Cell{0}", aIndex)

            ' Throws KeyNotFoundException for an index outside the column list.
            Return aRowDto.Cells(lIndexStr)
        End Function

        ''' <summary>
        ''' Overwrites every field of the cell.
        ''' </summary>
        Private Sub FillInCellValues(aRowDto As WorksheetDetailsDataDTO.RowDto, aIndex As Integer, aId As Dictionary(Of String, Decimal), aStatus As RnDSuiteGridCellStatus,
                                     aObjectType As ObjectType, aStyle As String, aValue As Object, aFormat As String, Optional aExtendedProperties As Dictionary(Of String, Object) = Nothing,
                                     Optional aShouldApplyFormat As Boolean = True)
            ' Every filler writes through here, so the last write to a column index decides all of
            ' the cell's fields.
            Dim lCell = GetGridCell(aRowDto, aIndex)

            ' The id and extended-property dictionaries are stored by reference. Each caller
            ' builds fresh dictionaries per cell, so cells never share one.
            lCell.Id = aId
            lCell.Status = aStatus
            lCell.ObjectType = aObjectType
            lCell.Style = aStyle
            lCell.Format = aFormat
            lCell.Value = aValue
            lCell.ExtProps = aExtendedProperties
            lCell.ShouldApplyFormat = aShouldApplyFormat
        End Sub

        ''' <summary>
        ''' Returns an empty string when no style was recorded for the method.
        ''' </summary>
        Private Function GetMethodStyle(aMethodProperties As MethodProperties, aMethodStyles As Dictionary(Of RnD.BusinessLayer.Interfaces.Model.MethodKeys, String)) As String
            ' Matches on the six key values, not on dictionary key equality, so a style recorded
            ' under a separate MethodKeys instance is still found.
            Dim lMatchingMethodStatusStyle = From x In aMethodStyles
                                             Where x.Key.ParameterGroup.Value = aMethodProperties.Keys.ParameterGroupId AndAlso
                                                   x.Key.ParameterGroupNode.Value = aMethodProperties.Keys.ParameterGroupNode AndAlso
                                       x.Key.Parameter.Value = aMethodProperties.Keys.ParameterId AndAlso
                                       x.Key.ParameterNode.Value = aMethodProperties.Keys.ParameterNode AndAlso
                                       x.Key.MethodId.Value = aMethodProperties.Keys.MethodId AndAlso
                                       x.Key.MethodNode.Value = aMethodProperties.Keys.MethodNode
                                             Select x


            ' Any and First each enumerate the query over the whole dictionary. FillInMethodData
            ' keeps at most one entry per six-value key, so at most one entry can match.
            If Not lMatchingMethodStatusStyle.Any() Then
                Return ""
            Else
                Dim lMatchingStyleKeyValuePair = lMatchingMethodStatusStyle.First()
                Return lMatchingStyleKeyValuePair.Value
            End If
        End Function

        ''' <summary>
        ''' Same lookup as the overload above, for attribute sets, whose Keys expose the same six
        ''' fields.
        ''' </summary>
        Private Function GetMethodStyle(aMethodAttributes As MethodAttrs, aMethodStyles As Dictionary(Of RnD.BusinessLayer.Interfaces.Model.MethodKeys, String)) As String
            Dim lMatchingMethodStatusStyle = From x In aMethodStyles
                                             Where x.Key.ParameterGroup.Value = aMethodAttributes.Keys.ParameterGroupId AndAlso
                                                   x.Key.ParameterGroupNode.Value = aMethodAttributes.Keys.ParameterGroupNode AndAlso
                                       x.Key.Parameter.Value = aMethodAttributes.Keys.ParameterId AndAlso
                                       x.Key.ParameterNode.Value = aMethodAttributes.Keys.ParameterNode AndAlso
                                       x.Key.MethodId.Value = aMethodAttributes.Keys.MethodId AndAlso
                                       x.Key.MethodNode.Value = aMethodAttributes.Keys.MethodNode
                                             Select x


            If Not lMatchingMethodStatusStyle.Any() Then
                Return ""
            Else
                Dim lMatchingStyleKeyValuePair = lMatchingMethodStatusStyle.First()
                Return lMatchingStyleKeyValuePair.Value
            End If
        End Function

        ''' <summary>
        ''' Each of these checks is a plain string equality against a name fixed at construction.
        ''' </summary>
        Private Function CheckIfValueStringPropertyOfMethod(aPropertyName As String) As Boolean
            Return aPropertyName = mMethodValueStringProperty
        End Function

        Private Function CheckIfValueStringPropertyOfCell(aPropertyName As String) As Boolean
            Return aPropertyName = mMethodCellValueStringProperty
        End Function

        Private Function CheckIfValueDoublePropertyOfMethod(aPropertyName As String) As Boolean
            Return aPropertyName = mMethodValueDoubleProperty
        End Function

        Private Function CheckIfValueDoublePropertyOfCell(aPropertyName As String) As Boolean
            Return aPropertyName = mMethodCellValueDoubleProperty
        End Function

        Private Function CheckIfValueRawPropertyOfCell(aPropertyName As String) As Boolean
            Return aPropertyName = mMethodCellValueRawProperty
        End Function

        Private Function GetValueDoublePropertyOfMethod(aProperties As Dictionary(Of String, Object)) As Double?
            Return GetDoubleProperty(mMethodValueDoubleProperty, aProperties)
        End Function

        Private Function GetMethodShortDescriptionValueStringPropertyOfMethod(aProperties As Dictionary(Of String, Object)) As String
            Return GetStringProperty(mMethodShortDescriptionProperty, aProperties)
        End Function

        Private Function GetMethodSampleShortDescriptionValueStringPropertyOfMethod(aProperties As Dictionary(Of String, Object)) As String
            Return GetStringProperty(mMethodSampleShortDescriptionProperty, aProperties)
        End Function

        Private Function GetValueRawPropertyOfCell(aProperties As Dictionary(Of String, Object)) As Double?
            Return GetDoubleProperty(mMethodCellValueRawProperty, aProperties)
        End Function

        Private Function GetValueDoublePropertyOfCell(aProperties As Dictionary(Of String, Object)) As Double?
            Return GetDoubleProperty(mMethodCellValueDoubleProperty, aProperties)
        End Function

        Private Function GetDoubleProperty(aPropertyName As String, aProperties As Dictionary(Of String, Object)) As Double?
            Dim lValue As Object

            If aProperties.ContainsKey(aPropertyName) Then
                lValue = aProperties(aPropertyName)
                If IsDBNull(lValue) Then
                    Return Nothing
                Else
                    Return Convert.ToDouble(lValue, CultureInfo.InvariantCulture)
                End If
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' A missing key and DBNull both give Nothing; any other value goes through CStr.
        ''' </summary>
        Private Function GetStringProperty(aPropertyName As String, aProperties As Dictionary(Of String, Object)) As String
            Dim lValue As Object

            If aProperties.ContainsKey(aPropertyName) Then
                lValue = aProperties(aPropertyName)
                If IsDBNull(lValue) Then
                    Return Nothing
                Else
                    Return CStr(lValue)
                End If
            End If

            Return Nothing
        End Function

#Region "Column Definition related helper methods"

        ''' <summary>
        ''' Cached result of a column lookup: the column's position in the list, its editable flag,
        ''' and whether it is hidden.
        ''' </summary>
        Private Class ColumnDefinitionPartial
            Public Property Index As Integer
            Public Property Editable As Boolean
            Public Property Hidden As Boolean
        End Class

        Private Function GetColumnDefinitionPartial(aPropertyName As String, aObjectType As ObjectType,
                                                    Optional aObjectDefinitionId As Decimal = 0, Optional aObjectDefinitionTextId As String = "") As ColumnDefinitionPartial
            Dim lKey As String

            ' The key mirrors the lookup branches below. A positive id wins, then a non-blank text
            ' id, then type and property alone. For id 12 the key is "<type
            ' description>.12.<property>". An id of 0 or less counts as no id.
            If aObjectDefinitionId > 0 Then
                lKey = String.Format("{0}.{1}.{2}", aObjectType.GetDescription(), aObjectDefinitionId, aPropertyName)
            Else
                If Not String.IsNullOrWhiteSpace(aObjectDefinitionTextId) Then
                    lKey = String.Format("{0}.{1}.{2}", aObjectType.GetDescription(), aObjectDefinitionTextId, aPropertyName)
                Else
                    lKey = String.Format("{0}.{1}", aObjectType.GetDescription(), aPropertyName)
                End If
            End If


            ' Only hits are cached. A property without a column is searched for in the full list
            ' again each time it appears.
            If mColumnIndex.ContainsKey(lKey) Then
                ' A cache hit skips the list search and returns the same instance, so callers
                ' share one object per key.
                Return mColumnIndex(lKey)
            Else
                Dim lColumnDefinition As WorksheetDetailsColumnDefinition = Nothing
                If aObjectDefinitionId > 0 Then
                    ' There is no fallback here. When an id or text id is given, a definition for
                    ' the same property without that id does not match.
                    lColumnDefinition = mColumnDefinitions.FirstOrDefault(Function(x) x.ObjectType = aObjectType AndAlso x.PropertyName = aPropertyName AndAlso x.ObjectDefinitionId = aObjectDefinitionId)
                ElseIf Not String.IsNullOrWhiteSpace(aObjectDefinitionTextId) Then
                    ' Method-cell lookups land here, with the cell short description as the text
                    ' id.
                    lColumnDefinition = mColumnDefinitions.FirstOrDefault(Function(x) x.ObjectType = aObjectType AndAlso x.PropertyName = aPropertyName AndAlso
                        x.ObjectDefinitionTextId = aObjectDefinitionTextId)
                ElseIf lColumnDefinition Is Nothing Then
                    ' Reached only when there is no positive id and no text id. lColumnDefinition
                    ' is still Nothing at this point, so the condition always holds.
                    lColumnDefinition = mColumnDefinitions.FirstOrDefault(Function(x) x.ObjectType = aObjectType AndAlso x.PropertyName = aPropertyName)
                End If

                If lColumnDefinition Is Nothing Then
                    ' Misses are not cached. Callers treat Nothing as no column and leave the item
                    ' out of the row.
                    Return Nothing
                Else
                    Dim lColumnDefIdx As Integer = mColumnDefinitions.IndexOf(lColumnDefinition)

                    If lColumnDefIdx < 0 Then
                        Throw New BusinessException(String.Format(GetTranslatedException("PropertyNotDefinedInWorksheet"), aPropertyName, aObjectType.GetDescription()))
                    End If

                    ' Index is the position in the column list, which is also the n in the
                    ' "Cell{n}" key created by GetNewRow. Only NullableBool.True marks a column
                    ' hidden.
                    Dim lColumnDefExtended = New ColumnDefinitionPartial() With {.Index = lColumnDefIdx, .Editable = lColumnDefinition.Editable, .Hidden = lColumnDefinition.Hidden = NullableBool.True}
                    ' The key was checked absent above, so this Add cannot meet a duplicate.
                    mColumnIndex.Add(lKey, lColumnDefExtended)

                    Return lColumnDefExtended
                End If

            End If
        End Function

        ''' <summary>
        ''' Example: allow-modify converts to Yes and the end date is DBNull, so the set is
        ''' editable. Allow-modify Yes with an end-date value gives read-only. A missing
        ''' allow-modify key gives read-only without the end date being checked.
        ''' </summary>
        Private Function GetObjectEditableValue(aProperties As Dictionary(Of String, Object)) As Boolean

            Dim lObjectEditable As Boolean

            lObjectEditable = False
            ' A missing allow-modify key means not editable.
            If aProperties.ContainsKey(mStatusAllowModifyProperty) Then
                ' The stored value is read as text and converted with ConvertAllowModify before it
                ' is compared with AllowModify.Yes.
                lObjectEditable = Global.RnD.Model.EF.Enums.EdmFunctions.ConvertAllowModify(aProperties(mStatusAllowModifyProperty).ToString()) = AllowModify.Yes
            End If

            If lObjectEditable AndAlso aProperties.ContainsKey(mExecutionEndDateProperty) Then
                ' Only DBNull counts as no end date; any other value, Nothing included, makes the
                ' object read-only. A missing end-date key leaves the allow-modify result
                ' unchanged.
                lObjectEditable = aProperties(mExecutionEndDateProperty) Is DBNull.Value
            End If

            Return lObjectEditable
        End Function

        Private Function IsMethodCellProtected(aMethodCellProperties As MethodCellProperties) As Boolean
            Dim lIsProtectedValue As Object = Nothing
            If aMethodCellProperties IsNot Nothing Then
                Dim lIsProtectedProperty = aMethodCellProperties.Items.FirstOrDefault(Function(x) x.Key = mMethodCellIsProtectedProperty)
                lIsProtectedValue = lIsProtectedProperty.Value
            End If

            If lIsProtectedValue Is Nothing Or (lIsProtectedValue IsNot Nothing AndAlso lIsProtectedValue.Equals("No")) Then
                Return False
            Else
                Return True
            End If
        End Function

        Private Function GetObjectEditableValue(aWorksheetDetailsRow As WorksheetDetailsData.WorksheetDetailsRow, aMethodCellProperties As MethodCellProperties) As Boolean
            ' Every method cell needs the property set of its own method in the same row, matched
            ' on sample and the six method keys. Without it, InvalidCellInWorksheet is thrown.
            ' MethodProperties must not be Nothing whenever the row has method cells.
            Dim lMethodProperty As MethodProperties = aWorksheetDetailsRow.MethodProperties.FirstOrDefault(Function(x) x.Keys.SampleId = aMethodCellProperties.Keys.SampleId AndAlso
                                                                                                            x.Keys.ParameterGroupId = aMethodCellProperties.Keys.ParameterGroupId AndAlso
                                                                                                            x.Keys.ParameterGroupNode = aMethodCellProperties.Keys.ParameterGroupNode AndAlso
                                                                                                            x.Keys.ParameterId = aMethodCellProperties.Keys.ParameterId AndAlso
                                                                                                            x.Keys.ParameterNode = aMethodCellProperties.Keys.ParameterNode AndAlso
                                                                                                            x.Keys.MethodId = aMethodCellProperties.Keys.MethodId AndAlso
                                                                                                            x.Keys.MethodNode = aMethodCellProperties.Keys.MethodNode)
            If (lMethodProperty Is Nothing) Then
                Throw New BusinessException(String.Format(GetTranslatedException("InvalidCellInWorksheet"),
                                                          aWorksheetDetailsRow.RowNr, aMethodCellProperties.Keys.SampleId, aMethodCellProperties.Keys.ParameterGroupId,
                                                          aMethodCellProperties.Keys.ParameterGroupNode,
                                                          aMethodCellProperties.Keys.ParameterId, aMethodCellProperties.Keys.ParameterNode, aMethodCellProperties.Keys.MethodId,
                                                          aMethodCellProperties.Keys.MethodNode))
            End If

            ' The status test reuses the dictionary overload on the parent method's items, so a
            ' method cell is never editable when its method is not.
            If GetObjectEditableValue(lMethodProperty.Items) Then
                ' Calculated cells are never editable, whatever the method status.
                Return (Not GetCellType(aMethodCellProperties) = CellType.CalculatedField)
            End If

            ' Reached when the parent method is not editable by status or end date.
            Return False
        End Function

        Private Function IsMethodCellACalculatedField(aMethodCellProperties As MethodCellProperties) As Boolean
            Return GetCellType(aMethodCellProperties) = CellType.CalculatedField
        End Function

        ''' <summary>
        ''' Like the getters below, this throws CellPropertyNotFound when its property is missing
        ''' instead of assuming a default.
        ''' </summary>
        Private Function GetCellType(aMethodCellProperties As MethodCellProperties) As CellType
            If Not aMethodCellProperties.Items.ContainsKey(mMethodCellTypeProperty) Then
                Throw New BusinessException(String.Format(GetTranslatedException("CellPropertyNotFound"), mMethodCellTypeProperty))
            Else
                ' Stored as text under the _STR key and converted with ConvertCellType on every
                ' call. One method cell can run this several times: for editability, for the
                ' extended properties and for the editable check.
                Return Global.RnD.Model.EF.Enums.EdmFunctions.ConvertCellType(aMethodCellProperties.Items(mMethodCellTypeProperty).ToString())
            End If
        End Function

        Private Function GetIsProtected(aMethodCellProperties As MethodCellProperties) As ThreeState
            If Not aMethodCellProperties.Items.ContainsKey(mMethodCellIsProtectedProperty) Then
                Throw New BusinessException(String.Format(GetTranslatedException("CellPropertyNotFound"), mMethodCellIsProtectedProperty))
            Else
                ' Converted with ConvertThreeState. Only ThreeState.Yes has an effect on the
                ' status chosen in FillInMethodCellProperties.
                Return Global.RnD.Model.EF.Enums.EdmFunctions.ConvertThreeState(aMethodCellProperties.Items(mMethodCellIsProtectedProperty).ToString())
            End If
        End Function

        Private Function GetIsHidden(aMethodCellProperties As MethodCellProperties) As ThreeState
            If Not aMethodCellProperties.Items.ContainsKey(mMethodCellIsHiddenProperty) Then
                Throw New BusinessException(String.Format(GetTranslatedException("CellPropertyNotFound"), mMethodCellIsHiddenProperty))
            Else
                ' Converted the same way as protection. Hidden only matters for editable cells in
                ' columns that are neither hidden nor read-only.
                Return Global.RnD.Model.EF.Enums.EdmFunctions.ConvertThreeState(aMethodCellProperties.Items(mMethodCellIsHiddenProperty).ToString())
            End If
        End Function

        Private Function GetAutoRecalculateValue(aMethodCellProperties As MethodCellProperties) As NullableBool
            If Not aMethodCellProperties.Items.ContainsKey(mMethodAutoRecalcProperty) Then
                Throw New BusinessException(String.Format(GetTranslatedException("CellPropertyNotFound"), mMethodAutoRecalcProperty))
            Else
                ' GetAlwaysUsedPropertiesOfMethodCell calls this for every column-bound method
                ' cell, so every such set must carry the auto-recalc item or the load stops.
                Return Global.RnD.Model.EF.Enums.EdmFunctions.ConvertNullableBool(aMethodCellProperties.Items(mMethodAutoRecalcProperty).ToString())
            End If
        End Function

        Private Function GetCommentRequiredValue(aMethodCellProperties As MethodCellProperties) As NullableBool
            If Not aMethodCellProperties.Items.ContainsKey(mMethodCellCommentRequired) Then
                Throw New BusinessException(String.Format(GetTranslatedException("CellPropertyNotFound"), mMethodCellCommentRequired))
            Else
                ' The one caller adds CommentRequired only when the key exists. A set without the
                ' item therefore gets no CommentRequired entry instead of an exception.
                Return Global.RnD.Model.EF.Enums.EdmFunctions.ConvertNullableBool(aMethodCellProperties.Items(mMethodCellCommentRequired).ToString())
            End If
        End Function

#End Region

#End Region

    End Class
End Namespace
