' Holds the entity-set and property names used to read worksheet details, each resolved once per
' instance by passing a property-selecting lambda to Utils.GetLocalizedPropertyName instead of
' writing a literal. The names cover status rows (RndvSs), method rows (RndvScMe), method cells
' (RndvScMeCell) and cell inputs (RndvScMeCellInput) within the RnDConnection context. Enum-typed
' properties get EnumSuffix appended. A few fields combine names into a dotted path, a list or a
' lookup keyed by entity set. The fields are Protected ReadOnly, so the rest of this partial class
' reads them, and nothing here queries data.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports RnD.Common
Imports RnD.Model.EF

Namespace Worksheet
    Partial Friend Class WorksheetDetailsReader
        Inherits Base.SessionObject

        ''' <summary>
        ''' Takes the session and hands it to Base.SessionObject; the constructor sets nothing else,
        ''' since every field below is set by its own initializer.
        ''' </summary>
        Public Sub New(aSession As Interfaces.ISession(Of RnDConnection))

            ' The base call runs before the field initializers, so the base constructor cannot
            ' rely on any of the names below being set.
            MyBase.New(aSession)

        End Sub

        ''' <summary>
        ''' An enum-typed entity property is stored through its string twin, the property of the same
        ''' name with this suffix (ALLOW_MODIFY_STR for ALLOW_MODIFY).
        ''' </summary>
        Protected Const EnumSuffix As String = "_STR"

        ''' <summary>
        ''' Keys under which the configured value list, its type and the component join a method
        ''' cell's items; WorksheetDetailsDataSource reads them under these names.
        ''' </summary>
        Protected Const ValueListProperty As String = "ValueList"
        Protected Const ValueListTypeProperty As String = "ValueListType"
        Protected Const MethodCellComponentProperty As String = "Component"

        ''' <summary>
        ''' Name of the RndvSs entity set on RnDConnection, taken from the DbSet property rather
        ''' than from an entity property.
        ''' </summary>
        Protected ReadOnly mStatusEntitySetName As String = Utils.GetLocalizedPropertyName(Of RnDConnection, DbSet(Of RndvSs))(Function(x) x.RndvSs)

        Protected ReadOnly mStatusStyleProperty As String = Utils.GetLocalizedPropertyName(Of RndvSs, String)(Function(x) x.SS_STYLE1)
        Protected ReadOnly mStatusDescriptionProperty As String = Utils.GetLocalizedPropertyName(Of RndvSs, String)(Function(x) x.DESCRIPTION)
        ''' <summary>
        ''' ALLOW_MODIFY is typed Enums.AllowModify, so its name gets EnumSuffix to point at its
        ''' string twin.
        ''' </summary>
        Protected ReadOnly mStatusAllowModifyProperty As String =
            Utils.GetLocalizedPropertyName(Of RndvSs, Enums.AllowModify)(Function(x) x.ALLOW_MODIFY) +
            EnumSuffix

        Protected ReadOnly mMethodValueDoubleProperty As String =
            Utils.GetLocalizedPropertyName(Of RndvScMe, Double?)(Function(x) x.VALUE_F)
        Protected ReadOnly mMethodValueStringProperty As String =
            Utils.GetLocalizedPropertyName(Of RndvScMe, String)(Function(x) x.VALUE_S)
        Protected ReadOnly mMethodExecutionEndDate As String =
            Utils.GetLocalizedPropertyName(Of RndvScMe, DateTimeOffset?)(Function(x) x.EXEC_END_DATE)
        Protected ReadOnly mMethodDescription As String =
            Utils.GetLocalizedPropertyName(Of RndvScMe, String)(Function(x) x.DESCRIPTION)
        ''' <summary>
        ''' Dotted path through the RndvSs navigation to its DESCRIPTION, built from the navigation
        ''' name, a period and the name resolved from x.RndvSs.DESCRIPTION, giving the form
        ''' Navigation.Property.
        ''' </summary>
        Protected ReadOnly mMethodStatusDescription As String =
            Utils.GetLocalizedPropertyName(Of RndvScMe, RndvSs)(Function(x) x.RndvSs) +
            "." +
            Utils.GetLocalizedPropertyName(Of RndvScMe, String)(Function(x) x.RndvSs.DESCRIPTION)
        Protected ReadOnly mMethodFormatProperty As String =
            Utils.GetLocalizedPropertyName(Of RndvScMe, String)(Function(x) x.FORMAT)
        Protected ReadOnly mMethodAutoRecalcProperty As String =
            Utils.GetLocalizedPropertyName(Of RndvScMe, Enums.NullableBool)(Function(x) x.AUTORECALC) +
            EnumSuffix
        Protected ReadOnly mMethodReanalysisProperty As String =
            Utils.GetLocalizedPropertyName(Of RndvScMe, Decimal?)(Function(x) x.REANALYSIS)
        Protected ReadOnly mMethodDefinitionVersionProperty As String =
            Utils.GetLocalizedPropertyName(Of RndvScMe, Decimal?)(Function(x) x.MT_VERSION)

        Protected ReadOnly mCellValueStringProperty As String =
            Utils.GetLocalizedPropertyName(Of RndvScMeCell, String)(Function(x) x.VALUE_S)
        Protected ReadOnly mCellValueDoubleProperty As String =
            Utils.GetLocalizedPropertyName(Of RndvScMeCell, Double?)(Function(x) x.VALUE_F)
        Protected ReadOnly mCellValueRawProperty As String =
            Utils.GetLocalizedPropertyName(Of RndvScMeCell, Double?)(Function(x) x.VALUE_R)
        Protected ReadOnly mCellFormatProperty As String =
            Utils.GetLocalizedPropertyName(Of RndvScMeCell, String)(Function(x) x.FORMAT)
        Protected ReadOnly mCellShortDescriptionProperty As String =
            Utils.GetLocalizedPropertyName(Of RndvScMeCell, String)(Function(x) x.CELL_SHORT_DESC)
        ''' <summary>
        ''' The second type argument follows the selected property's type, which is Decimal here
        ''' against Decimal? for the method's REANALYSIS.
        ''' </summary>
        Protected ReadOnly mCellReanalysisProperty As String =
            Utils.GetLocalizedPropertyName(Of RndvScMeCell, Decimal)(Function(x) x.REANALYSIS)

        ''' <summary>
        ''' CELL_TP, IS_PROTECTED and HIDDEN are enum-typed, so each of these three names carries
        ''' EnumSuffix.
        ''' </summary>
        Protected ReadOnly mCellTypeProperty As String =
            Utils.GetLocalizedPropertyName(Of RndvScMeCell, Enums.CellType)(Function(x) x.CELL_TP) +
            EnumSuffix
        Protected ReadOnly mCellIsProtectedProperty As String =
            Utils.GetLocalizedPropertyName(Of RndvScMeCell, Enums.ThreeState)(Function(x) x.IS_PROTECTED) +
            EnumSuffix
        Protected ReadOnly mCellHiddenProperty As String =
            Utils.GetLocalizedPropertyName(Of RndvScMeCell, Enums.ThreeState)(Function(x) x.HIDDEN) +
            EnumSuffix

        Protected ReadOnly mSampleShortDescription As String =
            Utils.GetLocalizedPropertyName(Of RndvScMe, String)(Function(x) x.SC_VALUE)
        Protected ReadOnly mMethodShortDescription As String =
            Utils.GetLocalizedPropertyName(Of RndvScMe, String)(Function(x) x.ME_SHORT_DESC)
        Protected ReadOnly mMethodResultEditablePropery As String =
            Utils.GetLocalizedPropertyName(Of RndvScMe, Enums.NullableBool)(Function(x) x.ME_RESULT_EDITABLE) +
            EnumSuffix
        Protected ReadOnly mCellCommentRequired As String =
            Utils.GetLocalizedPropertyName(Of RndvScMeCell, Enums.NullableBool)(Function(x) x.COMMENT_REQUIRED) +
            EnumSuffix

        Protected ReadOnly mMethodEntitySetName As String = Utils.GetLocalizedPropertyName(Of RnDConnection, DbSet(Of RndvScMe))(Function(x) x.RndvScMe)
        Protected ReadOnly mCellEntitySetName As String = Utils.GetLocalizedPropertyName(Of RnDConnection, DbSet(Of RndvScMeCell))(Function(x) x.RndvScMeCell)
        Protected ReadOnly mCellRadioButtonGroupName As String = Utils.GetLocalizedPropertyName(Of RndvScMeCell, String)(Function(x) x.RADIO_BUTTON_GROUP)

        ''' <summary>
        ''' Equipment id and version are resolved here for the method and again below for its cells,
        ''' because both RndvScMe and RndvScMeCell carry EQ and EQ_VERSION.
        ''' </summary>
        Protected ReadOnly mMethodUsedEquipmentId As String = Utils.GetLocalizedPropertyName(Of RndvScMe, Decimal?)(Function(x) x.EQ)
        Protected ReadOnly mMethodUsedEquipmentVersion As String = Utils.GetLocalizedPropertyName(Of RndvScMe, Decimal?)(Function(x) x.EQ_VERSION)

        Protected ReadOnly mMethodCellUsedEquipmentId As String =
            Utils.GetLocalizedPropertyName(Of RndvScMeCell, Decimal?)(Function(x) x.EQ)
        Protected ReadOnly mMethodCellUsedEquipmentVersion As String =
            Utils.GetLocalizedPropertyName(Of RndvScMeCell, Decimal?)(Function(x) x.EQ_VERSION)

        Protected ReadOnly mMethodCellInputEntitySetName As String =
            Utils.GetLocalizedPropertyName(Of RnDConnection, DbSet(Of RndvScMeCellInput))(Function(x) x.RndvScMeCellInput)
        ''' <summary>
        ''' Only INPUT_TP is enum-typed and gets EnumSuffix; INPUT_SOURCE is already a string and is
        ''' used as is.
        ''' </summary>
        Protected ReadOnly mMethodCellInputProperties As New List(Of String) From {
            Utils.GetLocalizedPropertyName(Of RndvScMeCellInput, Enums.InputType)(Function(x) x.INPUT_TP) + EnumSuffix,
            Utils.GetLocalizedPropertyName(Of RndvScMeCellInput, String)(Function(x) x.INPUT_SOURCE)
        }

        ''' <summary>
        ''' Maps the cell input entity set to the properties to fetch from it. VB runs instance
        ''' initializers in declaration order, so this entry must stay below both fields it reads.
        ''' If it were moved above them, the key would be Nothing and adding it would throw
        ''' ArgumentNullException.
        ''' </summary>
        Protected ReadOnly mMethodCellInputPropertiesToRetrieve As New Dictionary(Of String, List(Of String)) From {
            {mMethodCellInputEntitySetName, mMethodCellInputProperties}
        }

        ''' <summary>
        ''' Groups five string-valued names: the sample and method short descriptions, the method
        ''' description, the status description path and the method's string value. Numeric names
        ''' such as mMethodValueDoubleProperty are left out. Like the dictionary above, it copies
        ''' fields at construction, so it must stay below them.
        ''' </summary>
        Protected ReadOnly mPropertiesWithoutFormat As New List(Of String) From {
            mSampleShortDescription,
            mMethodShortDescription,
            mMethodDescription,
            mMethodStatusDescription,
            mMethodValueStringProperty
        }

    End Class

End Namespace
