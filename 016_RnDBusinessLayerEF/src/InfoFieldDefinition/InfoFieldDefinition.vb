' Reads, creates, versions and updates info field definitions stored as RndvIe rows, together with
' their SQL text, referenced object, access rights, attributes, value lists, translations and
' layout associations. Reads start from GetHeader, GetHeaders or GetFull, which map a row to a DTO
' and then fill the value list through the value list helper. UpdateInfoField compares the new DTO
' with the old one. It then either inserts a row through UpdateInfoFieldRecord and
' InsertInfoFieldRecord or edits the tracked row, and hands each dependent collection to its
' helper. CreateNewVersion copies a full definition into the next version using the same helpers,
' and every part shares this object's Session and its lazily created helper objects.
Imports System.Globalization
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.InfoFieldDefinition
Imports RnD.BusinessLayer.Interfaces.Belmebex.ComponentList
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports InterfacesModel = RnD.BusinessLayer.Interfaces.Model

Namespace InfoFieldDefinition

    Partial Public Class InfoFieldDefinition
        Inherits RnD.BusinessLayer.EF.Base.BusinessObject
        Implements IInfoFieldDefinition

#Region "Constants, Privates & Statics"

        ''' <summary>
        ''' Filter for info field values: it drops component list, bill of material and parameter
        ''' profile grid definitions. The lambda goes through EnumExtensions.ConvertEnumToString
        ''' once, and the result is shared by every query that GetExclusionExpressionForInfoField
        ''' hands it to.
        ''' </summary>
        Private Shared ReadOnly ExcludingNonStandardInfoFieldTypeExpression As Expression(Of Func(Of RndvIe, Boolean)) = EnumExtensions.ConvertEnumToString(Of RndvIe)(Function(x) Not x.DSP_TP = DisplayType.ComponentList AndAlso Not x.DSP_TP = DisplayType.BillOfMaterial AndAlso Not x.DSP_TP = DisplayType.ParameterProfileGrid)
        ''' <summary>
        ''' Filter for request input: the same as the one above, but it keeps parameter profile grid
        ''' definitions, so only component list and bill of material definitions are excluded.
        ''' </summary>
        Private Shared ReadOnly ExcludingNonRequestInfoFieldTypeExpression As Expression(Of Func(Of RndvIe, Boolean)) = EnumExtensions.ConvertEnumToString(Of RndvIe)(Function(x) Not x.DSP_TP = DisplayType.ComponentList AndAlso Not x.DSP_TP = DisplayType.BillOfMaterial)

        ''' <summary>
        ''' The helper objects below are created on first use by the matching private properties.
        ''' They are then reused for the life of this object, all bound to the same Session.
        ''' </summary>
        Private _mInfoFieldDefinitionAccessRights As InfoFieldDefinitionAccessRights
        Private _mDefinitionAttributes As InfoFieldDefinitionAttributes
        Private _mDefinitionValueList As InfoFieldDefinitionValueList
        Private _InfoFieldLayouts As InfoFieldLayouts
        ''' <summary>
        ''' One container instance serves both ParameterSpecificationSet and ComponentList, and
        ''' whichever of the two properties is read first creates it.
        ''' </summary>
        Private _mBelmebex As RnD.BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory

#End Region

#Region "Constructor"
        ''' <summary>
        ''' Only code in this assembly can construct the object. The session goes to the base class
        ''' and is the Session that every query and helper here uses.
        ''' </summary>
        Friend Sub New(aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub
#End Region

#Region "Internal Methods"

#Region "Retrievals Object"

#Region "GetHeaders"
        ''' <summary>
        ''' Gets the infofield Definition header
        ''' </summary>
        ''' <param name="aInfoFieldId">The unique id - must be filled</param>
        ''' <param name="aInfoFieldVersion">The unique version - must be filled</param>
        ''' <returns></returns>
        Friend Function GetHeaders(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal) As InterfacesModel.InfoFieldDTO Implements IInfoFieldDefinition.GetHeaders
            'get the corresponding infoFieldversion
            Dim lResult = (From lUvie In Session.Context.RndvIe
                           Where lUvie.IE = aInfoFieldId AndAlso lUvie.VERSION = aInfoFieldVersion).Select(CustomMapper.RndvIe_Dto).FirstOrDefault
            'if infofield is found
            If lResult IsNot Nothing Then
                'get the original value list
                Dim lRndvIeInstance = Session.Context.RndvIe.FindFast(Session.Context, aInfoFieldId, DefinitionValueList.GetCorrectVersion(Of RndvIe)(aInfoFieldId, aInfoFieldVersion))
                'Get the value list and convert it to an internal value list
                'if the format is Sql, a special value list will be made
                If lResult.LookUpPtr = LookUpPtrIE.Sql Then
                    ' For a SQL lookup the DTO carries the statement text instead of a list. The
                    ' entity handed to the helpers is looked up at the version GetCorrectVersion
                    ' returns for the requested one, not directly at the requested version.
                    lResult.SqlValue = DefinitionValueList.GetSqlStatement(lRndvIeInstance)
                Else
                    ' Any other lookup type becomes a value list whose kind comes from
                    ' GetValueListType, with the row's own FORMAT passed along with the entity.
                    lResult.ValueList = DefinitionValueList.FillValueList(lRndvIeInstance, DefinitionValueList.GetValueListType(lResult.LookUpPtr), Nothing, lRndvIeInstance.FORMAT, True, False)
                End If
                If lRndvIeInstance.RndvIeReference IsNot Nothing Then
                    ' OBJECT_TYPE is stored as the enum member name, so Enum.Parse turns it back
                    ' into an ObjectType. An empty name assigns Nothing, and a name that is not an
                    ' ObjectType member makes Enum.Parse throw ArgumentException.
                    lResult.ReferencedObjectType = If(Not String.IsNullOrEmpty(lRndvIeInstance.RndvIeReference.OBJECT_TYPE), CType(System.Enum.Parse(GetType(ObjectType), lRndvIeInstance.RndvIeReference.OBJECT_TYPE), ObjectType), Nothing)
                End If
            End If
            ' Nothing when no row has exactly this id and version; unlike GetHeader, there is no
            ' fallback to another version.
            Return lResult
        End Function
#End Region

#Region "GetFull"
        ''' <summary>
        ''' The info field definition with its value list (or SQL statement), attributes and access
        ''' rights, and the grid of a parameter profile grid field or the component list of a
        ''' component list field. Nothing when the version does not exist.
        ''' </summary>
        Friend Function GetFull(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal) As InterfacesModel.InfoFieldFullDTO Implements IInfoFieldDefinition.GetFull
            ' Maps the row with the full mapper. The parts that mapper does not fill are gathered
            ' below from other helpers.
            Dim lResult = (From lUvie In Session.Context.RndvIe
                           Where lUvie.IE = aInfoFieldId AndAlso lUvie.VERSION = aInfoFieldVersion).Select(CustomMapper.RndvIe_FullDto).FirstOrDefault
            If lResult Is Nothing Then
                ' A missing version yields Nothing, which CreateNewVersion turns into a business
                ' exception.
                Return Nothing
            End If

            ' GetHeaders runs the same id and version query again. It is used here only for the
            ' value list or SQL text and for the referenced object type, which it resolves through
            ' the value list helper.
            Dim lHeader = GetHeaders(aInfoFieldId, aInfoFieldVersion)
            lResult.ValueList = lHeader.ValueList
            lResult.SqlValue = lHeader.SqlValue
            lResult.ReferencedObjectType = lHeader.ReferencedObjectType
            ' Attributes and access rights are read for exactly the requested version.
            lResult.Attributes = DefinitionAttributes.GetHeaders(aInfoFieldId, aInfoFieldVersion)
            lResult.AccessRights = DefinitionAccessRights.GetHeaders(aInfoFieldId, aInfoFieldVersion)

            ' Only one of the two type-specific parts is filled, and every other display type
            ' leaves both Nothing. CreateNewVersion reads ParameterSpecSetGrid of a grid field
            ' directly, so it depends on this being filled.
            If lResult.DisplayType = DisplayType.ParameterProfileGrid Then
                lResult.ParameterSpecSetGrid = ParameterSpecificationSet.GetHeader(aInfoFieldId, aInfoFieldVersion)
            ElseIf lResult.DisplayType = DisplayType.ComponentList Then
                lResult.ComponentList = ComponentList.GetHeader(aInfoFieldId, aInfoFieldVersion)
            End If
            Return lResult
        End Function
#End Region

#Region "GetHeader"
        ''' <summary>
        ''' Gets the infofield Definition header
        ''' </summary>
        ''' <param name="aInfoFieldId">The unique id - must be filled</param>
        ''' <param name="aInfoFieldVersion">The unique version - must be filled</param>
        ''' <returns></returns>
        ''' <remarks>if the requested version is not found then the highest version is returned</remarks>
        Friend Function GetHeader(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal) As InterfacesModel.InfoFieldDTO Implements IInfoFieldDefinition.GetHeader
            'if the version = -1, get the active version
            Dim lResult As InterfacesModel.InfoFieldDTO
            ' -1 selects the active version instead of a numbered one. When no active row exists,
            ' the highest-version fallback below still applies.
            If aInfoFieldVersion = -1 Then
                lResult = (From lUvie In Session.Context.RndvIe
                           Where lUvie.IE = aInfoFieldId AndAlso lUvie.ACTIVE = NullableBool.True).Select(CustomMapper.RndvIe_Dto).FirstOrDefault
            Else
                lResult = (From lUvie In Session.Context.RndvIe
                           Where lUvie.IE = aInfoFieldId AndAlso lUvie.VERSION = aInfoFieldVersion).Select(CustomMapper.RndvIe_Dto).FirstOrDefault
            End If
            'If infofield cannot be found - return the highest version
            If lResult Is Nothing Then
                Dim lAllVersions = (From lUvie In Session.Context.RndvIe
                                    Where lUvie.IE = aInfoFieldId).Select(CustomMapper.RndvIe_Dto)
                ' Keeps the first row whose version equals the largest version of this id. For
                ' example, with versions 1, 2 and 3, asking for version 7 returns version 3. An id
                ' without any rows returns Nothing.
                lResult = lAllVersions.Where(Function(x) x.ObjectVersion.Value = lAllVersions.Max(Function(y) y.ObjectVersion.Value)).FirstOrDefault
            End If
            Return lResult
        End Function
#End Region

#Region "CreateNewVersion"
        ''' <summary>
        ''' Creates a copy of an infofield. The existing modify/stamp is removed.
        ''' </summary>
        ''' <param name="aInfoFieldId">The infofield id</param>
        ''' <param name="aInfoFieldVersion">The version of the infofield that has to be copied</param>
        ''' <returns>An infofield.</returns>
        <SupportVersioningInUseVerification(aReferencedType:=ReferencedVerificationType.Infofields)>
        Friend Function CreateNewVersion(aInfoFieldId As Decimal?, aInfoFieldVersion As Decimal?) As InterfacesModel.InfoFieldFullDTO Implements IInfoFieldDefinition.CreateNewVersion

            'Get the infofield header for the version that has to be copied.
            Dim lInfoField = GetFull(aInfoFieldId.Value, aInfoFieldVersion.Value)
            'if the infofield cannot be found, throw an error
            If lInfoField Is Nothing Then
                ' GetFull returns Nothing for an unknown id or version, and the copy below needs
                ' the full DTO, so the call stops here with a business exception.
                Throw New RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("GetInfoFieldDefinitionFailed")))
            End If
            'clear the effective dates
            lInfoField.EffectiveFrom = Nothing
            ' The copy starts without effective dates; they are not carried over from the source
            ' version.
            lInfoField.EffectiveTill = Nothing
            ' Kept as the base version for the audit entry written by InsertInfoFieldRecord, and
            ' to look up the source's document list layout further down.
            Dim lOldVersion = lInfoField.ObjectVersion
            ' The same DTO becomes the new record, so only its version number changes. The id,
            ' description and every collection GetFull gathered move into the new version.
            lInfoField.ObjectVersion = VersionValidator.GetNextPossibleVersion(Of RndvIe)(aInfoFieldId.Value)

            'throw an error when the maximum version is exceeded
            If lInfoField.ObjectVersion < 2 Then
                ' A next version below 2 is reported as exceeding the maximum version, and nothing
                ' has been written to the context yet at this point.
                Throw New Exception(String.Format(GetTranslatedException("GetMaxVersionInfoField")))
            End If
            'insert this value in the table.
            InsertInfoFieldRecord(lInfoField, lOldVersion)

            ' SQL text read by GetFull gets its own RndvIeSql row under the new version. A field
            ' without SQL text adds no such row.
            If Not String.IsNullOrEmpty(lInfoField.SqlValue) Then
                Dim lRndvIeSqlInstance = New RndvIeSql With {.IE = lInfoField.ID.Value,
                                              .VERSION = lInfoField.ObjectVersion.Value,
                                              .SQLTEXT = lInfoField.SqlValue}
                lRndvIeSqlInstance.WHAT = What.AddInfofieldSql.ToString
                Session.Context.RndvIeSql.AddFast(Session.Context, lRndvIeSqlInstance)
            End If

            'update the access rights
            DefinitionAccessRights.Update(lInfoField.AccessRights, New List(Of InterfacesModel.AccessRightDTO), lInfoField.ID, lInfoField.ObjectVersion)
            'update the attributes
            Dim lNewRndvIeInstance = Session.Context.RndvIe.FindFast(Session.Context, lInfoField.ID, lInfoField.ObjectVersion)
            ' The entity lookup depends on InsertInfoFieldRecord having added the new row first.
            ' As with access rights just above, the empty old list makes every copied attribute
            ' count as new, and the value list below is handled the same way.
            DefinitionAttributes.Update(lInfoField.Attributes.ToList, New List(Of InterfacesModel.AttributeDTO), lNewRndvIeInstance)
            'update the value list
            DefinitionValueList.Update(If(lInfoField.ValueList IsNot Nothing, lInfoField.ValueList.ToList, New InterfacesModel.ValueList(Of InterfacesModel.ValueListBaseDTO)), New InterfacesModel.ValueList(Of InterfacesModel.ValueListBaseDTO), lInfoField.SqlValue, lNewRndvIeInstance, DefinitionValueList.GetValueListType(lInfoField.LookUpPtr), False)
            ' The copied grid is re-parented to the new version before it is saved, and it is
            ' passed with Nothing as the old grid.
            If lInfoField.DisplayType = DisplayType.ParameterProfileGrid Then
                lInfoField.ParameterSpecSetGrid.ParentVersion = lInfoField.ObjectVersion.Value
                ParameterSpecificationSet.UpdateDefinition(lInfoField.ID.Value, lInfoField.ObjectVersion.Value, lInfoField.ParameterSpecSetGrid, Nothing)
            End If
            ' The component list's layout is linked to the new version with LayoutVersion -1 and
            ' IsDefault False, the same shape UpdateInfoField uses for component list
            ' associations.
            If lInfoField.DisplayType = DisplayType.ComponentList Then
                InfoFieldLayouts.UpdateLayoutAssociations(New List(Of InterfacesModel.InfoFieldLayoutDTO), New List(Of InterfacesModel.InfoFieldLayoutDTO) From {
                    New InterfacesModel.InfoFieldLayoutDTO With {
                        .InfoField = lInfoField.ID.Value,
                        .InfoFieldVersion = lInfoField.ObjectVersion.Value,
                        .Layout = lInfoField.ComponentList.Layout,
                        .LayoutVersion = -1,
                        .IsDefault = False}})
            End If
            If lInfoField.DisplayType = DisplayType.BillOfMaterial Then
                ' Item and header layout associations are merged into one list. Each entry is
                ' re-keyed to the new version while keeping its layout, layout version and default
                ' flag, and all of them are passed as new associations.
                Dim lLayouts As List(Of InterfacesModel.InfoFieldLayoutDTO) = lInfoField.BomItemLayoutAssociations.Concat(lInfoField.BomHeaderLayoutAssociations).ToList
                If lLayouts IsNot Nothing AndAlso lLayouts.Any Then
                    InfoFieldLayouts.UpdateLayoutAssociations(New List(Of InterfacesModel.InfoFieldLayoutDTO), lLayouts.Select(Function(iely) New InterfacesModel.InfoFieldLayoutDTO With {.InfoField = iely.InfoField, .InfoFieldVersion = lInfoField.ObjectVersion.Value, .Layout = iely.Layout, .LayoutVersion = iely.LayoutVersion, .IsDefault = iely.IsDefault}).ToList)
                End If
            End If
            If lInfoField.DisplayType = DisplayType.DocumentListView Then
                ' The layout of the source version is looked up. When it has none, the default
                ' document list layout is used and flagged, so UpdateInfoFieldLayout knows the id
                ' came from the default.
                Dim lHasLayoutId = InfoFieldLayouts.GetLayoutId(lInfoField.ID.Value, lOldVersion.Value)
                Dim lNeedsDefaultLayout As Boolean = Not lHasLayoutId.HasValue
                Dim lLayoutId As Decimal? = If(lNeedsDefaultLayout, GetDefaultLayoutIdForDocumentListViewInfoField(), lHasLayoutId)
                InfoFieldLayouts.UpdateInfoFieldLayout(lLayoutId, lNeedsDefaultLayout, lInfoField)
            End If
            'Save the referenced object
            If lInfoField.ReferencedObject IsNot Nothing AndAlso Not String.IsNullOrEmpty(lInfoField.ReferencedObjectType.ToString) Then
                ' A referenced object is copied as a new RndvIeReference row under the new
                ' version, with the type stored as the enum member name that GetHeaders parses
                ' back.
                Dim lReference As New RndvIeReference With {
                    .IE = lInfoField.ID.Value,
                    .VERSION = lInfoField.ObjectVersion.Value,
                    .REFERENCE = lInfoField.ReferencedObject,
                    .OBJECT_TYPE = lInfoField.ReferencedObjectType.ToString
                    }
                Session.Context.RndvIeReference.AddFast(Session.Context, lReference)
            End If
            ' Translations are copied only when the new version is more than one above the copied
            ' one. For example, copying version 2 when the next possible version is 5 gives 5 - 2
            ' = 3 and copies them, while copying version 4 into 5 gives 1 and does not.
            If lInfoField.ObjectVersion - aInfoFieldVersion > 1 Then
                AddTranslationsToStandardProperties(aInfoFieldId, aInfoFieldVersion, lInfoField.ObjectVersion)
            End If
            ' The returned DTO now describes the new version, with the id unchanged.
            Return lInfoField
        End Function
#End Region

#Region "GetEditableVersion"
        ''' <summary>
        ''' Gets the editable version of a specific infofield
        ''' </summary>
        ''' <param name="aId">The infofield id</param>
        ''' <returns>An infofield.</returns>
        Friend Function GetEditableVersion(aId As Decimal?) As InterfacesModel.InfoFieldFullDTO Implements IInfoFieldDefinition.GetEditableVersion
            ' Looks for the single row of this id that has ALLOW_MODIFY 2 and is not active.
            ' SingleOrDefault throws InvalidOperationException if more than one row matches, and
            ' no match gives Nothing.
            Dim lInfoField = Session.Context.RndvIe.SingleOrDefault(Function(x) x.IE = aId.Value AndAlso x.ALLOW_MODIFY = 2 AndAlso x.ACTIVE = NullableBool.False)
            Dim lResult As InterfacesModel.InfoFieldFullDTO
            If lInfoField IsNot Nothing Then
                Dim lConverted As New InterfacesModel.InfoFieldFullDTO
                ' Only the row itself is mapped. The value list, attributes, access rights and
                ' other parts that GetFull gathers are not filled here.
                CustomMapper.Map(lInfoField, lConverted)
                lResult = lConverted
            Else
                lResult = Nothing
            End If
            Return lResult
        End Function
#End Region

#Region "GetInfoFieldValueList"
        ''' <summary>
        ''' Get the infofield list of values.
        ''' </summary>
        ''' <param name="aInfoFieldId">The infofield Id.</param>
        ''' <param name="aInfoFieldVersion">The infofield we want to retrieve</param>
        ''' <param name="aLookUpPtr">The look up type</param>
        ''' <returns>An infofield valuelist.</returns>
        Friend Function GetInfoFieldValueList(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal, aLookUpPtr As LookUpPtrIE) As IList(Of InterfacesModel.ValueListBaseDTO) Implements IInfoFieldDefinition.GetInfoFieldValueList
            ' The row is read at exactly the given version, not through GetCorrectVersion as in
            ' GetHeaders, and the lookup type comes from the caller rather than from the row.
            Dim lRndvIeInstance = Session.Context.RndvIe.FindFast(Session.Context, aInfoFieldId, aInfoFieldVersion)
            ' Differs from the call in GetHeaders only in passing False instead of True as the
            ' fifth argument of FillValueList.
            Return DefinitionValueList.FillValueList(lRndvIeInstance, DefinitionValueList.GetValueListType(aLookUpPtr), Nothing, lRndvIeInstance.FORMAT, False, False)
        End Function
#End Region

#End Region

#Region "Creation & Updates Object"

#Region "CreateInfoField"
        ''' <summary>
        ''' Creates default info field values.
        ''' </summary>
        ''' <returns>An infofield.</returns>
        Friend Function CreateInfoField(Optional aType As DisplayType = DisplayType.EditField) As InterfacesModel.InfoFieldFullDTO Implements IInfoFieldDefinition.CreateInfoField
            ' Builds a definition with defaults but adds nothing to the context. The row is
            ' written later, when UpdateInfoField finds no row for this id and version and
            ' UpdateInfoFieldRecord inserts it.
            Dim lNewInfoField As New InterfacesModel.InfoFieldFullDTO
            'Create a new MaintenableObject + INFOFIELD DEFINITION instance.
            Dim lRndvIeInstance As New RndvIe

            ' The RndvObjects rows with OBJECT 5 and OBJECT 4 supply the life cycle (DEF_LC) and
            ' history flag, and the sample life cycle, used below.
            Dim lDef = (From x In Session.Context.RndvObjects Where x.OBJECT = 5 Select x).FirstOrDefault
            Dim lDefaultLifeCycle = (From x In Session.Context.RndvObjects Where x.OBJECT = 4).FirstOrDefault
            ' The transition that leaves status 1000002 in that life cycle gives the status a new
            ' definition starts in. That status row then supplies ACTIVE and ALLOW_MODIFY.
            Dim lLcTr = (From x In Session.Context.RndvLcTr Where x.LC = lDef.DEF_LC AndAlso x.SS_FROM = 1000002 Select x).FirstOrDefault
            Dim lSs = (From x In Session.Context.RndvSs Where x.SS = lLcTr.SS_TO Select x).FirstOrDefault
            ' Only the active version of the default life cycle is used, both for LC_VERSION and
            ' for the life cycle name placed in the DTO.
            Dim lLifeCycle = (From x In Session.Context.RndvLc Where x.LC = lDef.DEF_LC And x.ACTIVE = NullableBool.True Select x).FirstOrDefault

            ' Takes the next id from the sequence, so each call uses up an id even when the
            ' definition is never saved.
            lRndvIeInstance.IE = SequenceGenerator.GetSequence(Of RndvIe)()
            lRndvIeInstance.ACTIVE = lSs.ACTIVE
            lRndvIeInstance.AR = 1
            lRndvIeInstance.ALLOW_MODIFY = lSs.ALLOW_MODIFY
            lRndvIeInstance.DSP_LEN = 140
            lRndvIeInstance.DSP_ROWS = 32
            lRndvIeInstance.LC = lDef.DEF_LC
            lRndvIeInstance.LC_VERSION = lLifeCycle.VERSION
            lRndvIeInstance.LOG_HS = lDef.LOG_HS
            lRndvIeInstance.SS = lLcTr.SS_TO
            ' A new definition always starts at version 1 with format C. The type-specific cases
            ' below may override the format in the DTO.
            lRndvIeInstance.VERSION = 1
            lRndvIeInstance.FORMAT = "C"
            lRndvIeInstance.INHERIT_AU = ThreeState.No
            lRndvIeInstance.DSP_TP = aType
            ' Left Nothing when there is no RndvObjects row with OBJECT 4.
            lRndvIeInstance.SC_LC = If(lDefaultLifeCycle Is Nothing, Nothing, lDefaultLifeCycle.DEF_LC)

            'Map db-object rndvie_instance to dto lNewInfofield
            CustomMapper.Map(lRndvIeInstance, lNewInfoField)

            ' Type-specific defaults are written to the mapped DTO, not to the entity, so they
            ' replace what the mapper copied. Case Else only covers unlisted types, which get an
            ' Undefined lookup type; listed types that set no lookup type keep whatever the mapper
            ' produced.
            Select Case aType
                Case DisplayType.ListBox
                    lNewInfoField.LookUpPtr = LookUpPtrIE.List
                Case DisplayType.Hyperlink, DisplayType.EditField
                    lNewInfoField.LookUpPtr = LookUpPtrIE.List
                    lNewInfoField.DisplayRows = 32
                Case DisplayType.RichTextBox
                    lNewInfoField.LookUpPtr = LookUpPtrIE.Sql
                    lNewInfoField.DisplayRows = 32
                Case DisplayType.CheckBox
                    lNewInfoField.LookUpPtr = LookUpPtrIE.Sql
                    ' A new checkbox starts with the description of NullableBool.False as its value.
                    lNewInfoField.InfoFieldValue = NullableBool.False.GetDescription
                Case DisplayType.ParameterProfileGrid
                    lNewInfoField.DisplayLength = 200
                    lNewInfoField.DisplayRows = 150
                    ' The empty grid is parented to the id and version 1 just assigned;
                    ' CreateNewVersion re-parents it when a copy is made.
                    lNewInfoField.ParameterSpecSetGrid = New InterfacesModel.PPSGGridSpecificationDTO With {.Parent = lRndvIeInstance.IE, .ParentVersion = lRndvIeInstance.VERSION}
                Case DisplayType.ComponentList
                    lNewInfoField.Format = "F.2"
                    lNewInfoField.DisplayLength = 200
                    lNewInfoField.DisplayRows = 150
                    ' An empty component list is attached, since UpdateInfoField writes component
                    ' list layout associations only when ComponentList is not Nothing.
                    lNewInfoField.ComponentList = New InterfacesModel.ComponentListFullDTO
                Case DisplayType.Hidden
                    lNewInfoField.DisplayLength = 300
                    lNewInfoField.DisplayRows = 200
                Case DisplayType.DateControl
                    lNewInfoField.Format = "F.2"
                    lNewInfoField.RadioButtonGroup = ""
                Case DisplayType.DocumentListView
                    lNewInfoField.DisplayLength = 760
                    lNewInfoField.DisplayRows = 540
                    ' Reads the default layout from preferences, which is the same value
                    ' UpdateInfoField compares against to decide whether the saved layout is the
                    ' default.
                    lNewInfoField.LayoutId = GetDefaultLayoutIdForDocumentListViewInfoField()
                Case DisplayType.ThreeDViewer
                    lNewInfoField.DisplayLength = 687
                    lNewInfoField.DisplayRows = 439
                Case DisplayType.ReferenceOtherObject
                    lNewInfoField.DisplayLength = 687
                    lNewInfoField.DisplayRows = 439
                    ' Reference fields start pointing at items. UpdateInfoFieldRecord writes a
                    ' reference row for every ReferenceOtherObject field it inserts.
                    lNewInfoField.ReferencedObjectType = ObjectType.Item
                Case DisplayType.Guid
                    lNewInfoField.DisplayRows = 32
                Case DisplayType.StatusCodeList
                    lNewInfoField.LookUpPtr = LookUpPtrIE.Sql
                    lNewInfoField.DisplayRows = 32
                Case DisplayType.LinkedDocument
                    lNewInfoField.DisplayLength = 160
                Case DisplayType.Barcode
                    lNewInfoField.DisplayRows = 24
                Case DisplayType.BillOfMaterial
                    ' F.6 is one of the formats IsValidBomFormat accepts, so this default passes
                    ' the check made when a bill of material field is saved.
                    lNewInfoField.Format = "F.6"
                    lNewInfoField.LookUpPtr = LookUpPtrIE.Undefined
                Case Else
                    lNewInfoField.LookUpPtr = LookUpPtrIE.Undefined
            End Select

            'Fill access rights.
            Dim lAccessRightsManager As New AccessRight.AccessRightsManager(Session)
            ' The name of the active life cycle version found above.
            lNewInfoField.LifeCycleDescription = lLifeCycle.NAME

            'Set access rights.
            lNewInfoField.AccessRights = lAccessRightsManager.GetInitialAccessRights(ObjectType.Infofield)

            'Set Attributes
            lNewInfoField.Attributes = New List(Of InterfacesModel.AttributeDTO)

            'Set Valuelist
            lNewInfoField.ValueList = New InterfacesModel.ValueList(Of InterfacesModel.ValueListBaseDTO)

            ' Attributes and value list start as empty collections rather than Nothing, so the
            ' update code receives real lists to compare.
            Return lNewInfoField
        End Function
#End Region

#Region "UpdateInfoField"
        ''' <summary>
        ''' Updates the infofield information.
        ''' </summary>
        ''' <param name="aNewInfoField">The new infofield information.</param>
        ''' <param name="aOldInfoField">The old infofield information.</param>
        Friend Sub UpdateInfoField(aNewInfoField As InterfacesModel.InfoFieldFullDTO, aOldInfoField As InterfacesModel.InfoFieldFullDTO) Implements IInfoFieldDefinition.UpdateInfoField
            ' True only when the caller passes id 0 at version 1. A fresh id is then drawn, and
            ' the old access rights, attributes and layouts are either ignored or re-keyed to that
            ' id.
            Dim lIsNewItem As Boolean = False
            'Compare with the old infofield to check if update is needed.
            Dim lInfoFieldComparisonObjects = CompareObjectsUtils.GetObjectComparer(GetType(InterfacesModel.InfoFieldFullDTO))


            ' The stored row is looked up before a new id may be assigned. When no row exists, the
            ' modify checks below are skipped entirely.
            Dim lOldInstance = Session.Context.RndvIe.FindFast(Session.Context, aNewInfoField.ID, aNewInfoField.ObjectVersion)
            If aNewInfoField.ObjectVersion.Value = 1 AndAlso aNewInfoField.ID.Value = 0 Then
                aNewInfoField.ID = SequenceGenerator.GetSequence(Of RndvIe)()
                lIsNewItem = True
            Else
                ' AllowModify is computed from the row's ALLOW_MODIFY and its access right. Any
                ' result other than Yes blocks a normal update.
                Dim lAllowModify As InterfacesModel.HasComputedAllowModify = If(lOldInstance IsNot Nothing, New InterfacesModel.HasComputedAllowModify With {.StatusAllowModify = lOldInstance.ALLOW_MODIFY, .AccessRight = lOldInstance.AR}, Nothing)
                If lAllowModify IsNot Nothing AndAlso Not lAllowModify.AllowModify = RnD.Common.Enums.AllowModify.Yes Then
                    ' With a read-only access right, only translations and value list entries may
                    ' still change, and every other kind of change ends in this branch.
                    If lAllowModify.AccessRight = RnD.Common.Enums.AccessRight.Read Then
                        ' Translations are compared with the same comparer that was built for the
                        ' full DTO.
                        Dim lHasTranslationChanges = lInfoFieldComparisonObjects.Compare(aNewInfoField.Translations, aOldInfoField.Translations).Differences.Any()
                        Dim lHasValueChanges As Boolean
                        ' When either side has no value list, the lists count as unchanged.
                        If aNewInfoField.ValueList IsNot Nothing AndAlso aOldInfoField.ValueList IsNot Nothing Then
                            lHasValueChanges = lInfoFieldComparisonObjects.Compare(aNewInfoField.ValueList.Values, aOldInfoField.ValueList.Values).Differences.Any()
                        End If
                        If Not lHasTranslationChanges AndAlso Not lHasValueChanges Then
                            ' Neither translations nor values differ, so the call is rejected as a
                            ' change to a read-only item.
                            Throw New RnD.Common.Exceptions.BusinessException(GetTranslatedException("ReadOnlyItem"))
                        ElseIf lHasTranslationChanges Then
                            'updating the translations is allowed ONLY when the infofield ar is readonly
                            MultiLanguage.UpdateTranslations(aNewInfoField)
                        End If
                        ' Only translations changed, so the record and every other collection are
                        ' left untouched.
                        If Not lHasValueChanges Then
                            Exit Sub
                        End If
                        ' Value list entries are written against the stored row, and the method
                        ' then ends without touching any other field.
                        UpdateValueListEntries(aNewInfoField, aOldInfoField, lOldInstance)
                        Exit Sub
                    End If
                    ' The definition is locked for every access right other than Read.
                    Throw New RnD.Common.Exceptions.BusinessException(GetTranslatedException("ReadOnlyItem"))
                End If
            End If

            ' Compares the full new DTO with the old one. Only differences lead to a record write,
            ' but the collections below are always passed to their helpers.
            Dim lResultInfoField = lInfoFieldComparisonObjects.Compare(aNewInfoField, aOldInfoField)
            'Check if update is needed (when there are differences)
            If lResultInfoField.Differences.Any Then
                'maintain INFOFIELD specific attributes
                UpdateInfoFieldRecord(aNewInfoField, lResultInfoField, aOldInfoField)
            End If

            'Insert an entry for every access right.
            DefinitionAccessRights.Update(If(aNewInfoField.AccessRights IsNot Nothing, aNewInfoField.AccessRights, New List(Of InterfacesModel.AccessRightDTO)), If(aOldInfoField.AccessRights IsNot Nothing AndAlso Not lIsNewItem, aOldInfoField.AccessRights, New List(Of InterfacesModel.AccessRightDTO)), aNewInfoField.ID, aNewInfoField.ObjectVersion)
            ' Looked up again after UpdateInfoFieldRecord, which is where a new definition's row
            ' is added. Attributes and value list entries are attached to this entity.
            Dim lRndvIeInstance = Session.Context.RndvIe.FindFast(Session.Context, aNewInfoField.ID, aNewInfoField.ObjectVersion)
            ' For a new item the old attributes are replaced by an empty list, so every attribute
            ' counts as added, as with access rights just above.
            DefinitionAttributes.Update(If(aNewInfoField.Attributes IsNot Nothing, aNewInfoField.Attributes.ToList, New List(Of InterfacesModel.AttributeDTO)), If(aOldInfoField.Attributes IsNot Nothing AndAlso Not lIsNewItem, aOldInfoField.Attributes.ToList, New List(Of InterfacesModel.AttributeDTO)), lRndvIeInstance)

            'update the value list
            UpdateValueListEntries(aNewInfoField, aOldInfoField, lRndvIeInstance)

            ' Translations are handed to MultiLanguage on every normal update, whether or not they
            ' differ.
            MultiLanguage.UpdateTranslations(aNewInfoField)

            If aNewInfoField.DisplayType = DisplayType.ParameterProfileGrid Then
                ' The grid helper receives both the new and the old grid of this definition.
                ParameterSpecificationSet.UpdateDefinition(aNewInfoField.ID.Value, aNewInfoField.ObjectVersion.Value, aNewInfoField.ParameterSpecSetGrid, aOldInfoField.ParameterSpecSetGrid)
            End If

            If aNewInfoField.DisplayType = DisplayType.BillOfMaterial Then
                ' Old item and header associations are merged into one list: both lists when both
                ' exist, otherwise whichever one exists, and Nothing when neither does.
                Dim lOldLayouts As List(Of InterfacesModel.InfoFieldLayoutDTO) = aOldInfoField.BomItemLayoutAssociations
                If aOldInfoField.BomItemLayoutAssociations IsNot Nothing And aOldInfoField.BomHeaderLayoutAssociations IsNot Nothing Then
                    lOldLayouts = aOldInfoField.BomItemLayoutAssociations.Concat(aOldInfoField.BomHeaderLayoutAssociations).ToList
                ElseIf aOldInfoField.BomItemLayoutAssociations Is Nothing And aOldInfoField.BomHeaderLayoutAssociations IsNot Nothing Then
                    lOldLayouts = aOldInfoField.BomHeaderLayoutAssociations
                ElseIf aOldInfoField.BomItemLayoutAssociations IsNot Nothing And aOldInfoField.BomHeaderLayoutAssociations Is Nothing Then
                    lOldLayouts = aOldInfoField.BomItemLayoutAssociations
                End If

                If lIsNewItem Then
                    ' For a new item the old associations are copied onto the new id and version,
                    ' keeping layout, layout version and default flag, and are all passed as
                    ' additions.
                    InfoFieldLayouts.UpdateLayoutAssociations(New List(Of InterfacesModel.InfoFieldLayoutDTO), lOldLayouts.Select(Function(iely) New InterfacesModel.InfoFieldLayoutDTO With {.InfoField = aNewInfoField.ID.Value, .InfoFieldVersion = aNewInfoField.ObjectVersion.Value, .Layout = iely.Layout, .LayoutVersion = iely.LayoutVersion, .IsDefault = iely.IsDefault}).ToList)
                Else
                    ' New associations are merged in the same way. The helper then receives the
                    ' old and new lists, with empty lists used in place of Nothing.
                    Dim lNewLayouts As List(Of InterfacesModel.InfoFieldLayoutDTO) = aNewInfoField.BomItemLayoutAssociations
                    If aNewInfoField.BomItemLayoutAssociations IsNot Nothing And aNewInfoField.BomHeaderLayoutAssociations IsNot Nothing Then
                        lNewLayouts = aNewInfoField.BomItemLayoutAssociations.Concat(aNewInfoField.BomHeaderLayoutAssociations).ToList
                    ElseIf aNewInfoField.BomItemLayoutAssociations IsNot Nothing And aNewInfoField.BomHeaderLayoutAssociations Is Nothing Then
                        lNewLayouts = aNewInfoField.BomItemLayoutAssociations
                    ElseIf aNewInfoField.BomItemLayoutAssociations Is Nothing And aNewInfoField.BomHeaderLayoutAssociations IsNot Nothing Then
                        lNewLayouts = aNewInfoField.BomHeaderLayoutAssociations
                    End If
                    InfoFieldLayouts.UpdateLayoutAssociations(If(lOldLayouts, New List(Of InterfacesModel.InfoFieldLayoutDTO)), If(lNewLayouts, New List(Of InterfacesModel.InfoFieldLayoutDTO)))
                End If

                ' The format is checked after the row and layouts have been handed over, and an
                ' invalid one throws. For example, format C fails while F.2 passes.
                If Not IsValidBomFormat(lRndvIeInstance) Then
                    Throw New RnD.Common.Exceptions.BusinessException(GetTranslatedException("InvalidBomFormat"))
                End If
            End If

            If aNewInfoField.DisplayType = DisplayType.ComponentList Then
                ' Layout associations are written only when the DTO carries a component list,
                ' linking its layout with LayoutVersion -1 and IsDefault False.
                If aNewInfoField.ComponentList IsNot Nothing Then
                    If lIsNewItem Then
                        InfoFieldLayouts.UpdateLayoutAssociations(New List(Of InterfacesModel.InfoFieldLayoutDTO), New List(Of InterfacesModel.InfoFieldLayoutDTO) From {
                            New InterfacesModel.InfoFieldLayoutDTO With {
                                .InfoField = aNewInfoField.ID.Value,
                                .InfoFieldVersion = aNewInfoField.ObjectVersion.Value,
                                .Layout = aNewInfoField.ComponentList.Layout,
                                .LayoutVersion = -1,
                                .IsDefault = False}})
                    Else
                        ' For an existing item the old association is passed as the old list and
                        ' the new one as the new list, even when both name the same layout.
                        InfoFieldLayouts.UpdateLayoutAssociations(New List(Of InterfacesModel.InfoFieldLayoutDTO) From {
                            New InterfacesModel.InfoFieldLayoutDTO With {
                                .InfoField = aOldInfoField.ID.Value,
                                .InfoFieldVersion = aOldInfoField.ObjectVersion.Value,
                                .Layout = aOldInfoField.ComponentList.Layout,
                                .LayoutVersion = -1,
                                .IsDefault = False}}, New List(Of InterfacesModel.InfoFieldLayoutDTO) From {
                            New InterfacesModel.InfoFieldLayoutDTO With {
                                .InfoField = aNewInfoField.ID.Value,
                                .InfoFieldVersion = aNewInfoField.ObjectVersion.Value,
                                .Layout = aNewInfoField.ComponentList.Layout,
                                .LayoutVersion = -1,
                                .IsDefault = False}})
                    End If
                End If
                ' The component list is read again after saving, and the result replaces the
                ' caller's DTO value.
                aNewInfoField.ComponentList = ComponentList.GetHeader(aNewInfoField.ID.Value, aNewInfoField.ObjectVersion.Value)
            End If

            'Save the infofield layout association
            If aNewInfoField.DisplayType = DisplayType.DocumentListView Then
                Dim lLayoutId = aNewInfoField.LayoutId
                ' The default flag is true only when the chosen layout equals the current default
                ' preference. For example, with a default of 12, LayoutId 12 sets the flag and
                ' LayoutId 15 does not.
                InfoFieldLayouts.UpdateInfoFieldLayout(lLayoutId, lLayoutId.Equals(GetDefaultLayoutIdForDocumentListViewInfoField), aNewInfoField)
            End If
        End Sub
#End Region

#End Region

#Region "Helpers"

#Region "IsValidBomFormat"
        ''' <summary>
        ''' Checks if the given format is a valid math format.
        ''' </summary>
        ''' <param name="aRndvIeInstance">The infofield rndvieinstance.</param>
        ''' <returns>Whether or not the format is a math one.</returns>
        Private Shared Function IsValidBomFormat(aRndvIeInstance As RndvIe) As Boolean
            ' An exact, case-sensitive match against F.0 to F.6, so a Nothing format or a
            ' lower-case one such as f.2 fails.
            Return {"F.0", "F.1", "F.2", "F.3", "F.4", "F.5", "F.6"}.Contains(aRndvIeInstance.FORMAT)
        End Function
#End Region

#Region "ExcludeInfoFieldTypesFromQuery"
        ''' <summary>
        ''' Applies the exclusion filter for the given info field type as an extra Where. Types
        ''' without a filter get the query back unchanged.
        ''' </summary>
        Friend Shared Function ExcludeInfoFieldTypesFromQuery(ByVal aExpression As IQueryable(Of RndvIe), infoFieldType As Decimal) As IQueryable(Of RndvIe)
            Dim exclusionExpression As Expression(Of Func(Of RndvIe, Boolean)) = GetExclusionExpressionForInfoField(infoFieldType)
            Return If(exclusionExpression IsNot Nothing, aExpression.Where(exclusionExpression), aExpression)
        End Function

#End Region

#Region "GetExclusionExpressionForInfoField"
        ''' <summary>
        ''' 0 and 2 map to the two cached filters; any other value returns Nothing, meaning no
        ''' exclusion.
        ''' </summary>
        Friend Shared Function GetExclusionExpressionForInfoField(aInfoFieldType As Decimal) As Expression(Of Func(Of RndvIe, Boolean))
            Select Case aInfoFieldType
                Case 0 'INFOFIELD_VALUE
                    Return ExcludingNonStandardInfoFieldTypeExpression
                Case 2 'REQUEST_INPUT
                    Return ExcludingNonRequestInfoFieldTypeExpression
                Case Else
                    Return Nothing
            End Select
        End Function

#End Region

#Region "GetDefaultLayoutIdForDocumentListViewInfoField"
        ''' <summary>
        ''' The default layout id is the value of preference dclistViewLy with SEQ 1, converted with
        ''' Convert.ToDecimal.
        ''' </summary>
        Friend Function GetDefaultLayoutIdForDocumentListViewInfoField() As Decimal
            Return Convert.ToDecimal((From lPref In Session.Context.RndvPref Where lPref.PREF_NAME = "dclistViewLy" AndAlso lPref.SEQ = 1 Select lPref).FirstOrDefault.PREF_VALUE)
        End Function
#End Region

#Region "GetLayoutDetailsForDocumentListViewInfoField"
        ''' <summary>
        ''' Gets the layout details for a document list view infofield.
        ''' </summary>
        ''' <param name="aLayoutId">The layout id; when empty the default layout is used.</param>
        Public Function GetLayoutDetailsForDocumentListViewInfoField(aLayoutId As Decimal?) As IEnumerable(Of InterfacesModel.LayoutDetailDTO)
            ' A missing id falls back to the default document list layout before the details are
            ' read.
            Return If(Not aLayoutId.HasValue, Layout.GetLayoutDetailsBasedOnId(GetDefaultLayoutIdForDocumentListViewInfoField()), Layout.GetLayoutDetailsBasedOnId(aLayoutId.Value))
        End Function
#End Region

#Region "GetLayoutId"
        ''' <summary>
        ''' The version is first passed through GetCorrectVersion. When that version has no layout,
        ''' the default document list layout id is returned, so a value is always produced.
        ''' </summary>
        Friend Function GetLayoutId(aId As Decimal, aVersion As Decimal) As Decimal Implements IInfoFieldDefinition.GetLayoutId
            Dim lVersion = DefinitionValueList.GetCorrectVersion(Of RndvIe)(aId, aVersion)
            Dim lLayoutId = InfoFieldLayouts.GetLayoutId(aId, lVersion)
            Return If(lLayoutId.HasValue, lLayoutId.Value, GetDefaultLayoutIdForDocumentListViewInfoField())
        End Function
#End Region
#End Region

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Update the corresponding database record for the infoField.
        ''' </summary>
        ''' <param name="aInfoField">The infofield internal object.</param>
        ''' <param name="aComparisonResult">The result difference of comparing aInfeofield with the database instance</param>
        ''' <param name="aOldInfoField">The details for the infofield object previous state.</param>
        ''' <remarks>The infofield SqlValue can have these values:<br/>
        ''' - null : No SQL Value provided. InfoField LookupPtr has changed from Sql value to other value.<br/>
        ''' - Empty String : InfoField.SqlValue removed from user interface, but LookupPtr is still Sql value.<br/>
        ''' - non-empty String : SQL value has changed or set for first time.<br/>
        ''' </remarks>
        Private Sub UpdateInfoFieldRecord(aInfoField As InterfacesModel.InfoFieldFullDTO, aComparisonResult As KellermanSoftware.CompareNetObjects.ComparisonResult, aOldInfoField As InterfacesModel.InfoFieldFullDTO)
            ' A missing row means the definition has not been saved yet, so the first branch
            ' inserts instead of updating.
            Dim lRndvIeInstance = Session.Context.RndvIe.FindFast(Session.Context, aInfoField.ID, aInfoField.ObjectVersion)
            Dim lSqlProperty As String = "SqlValue"
            If lRndvIeInstance Is Nothing Then
                ' SqlValue is matched by its bare property name, and any difference writes a new
                ' RndvIeSql row for this version.
                If aComparisonResult.Differences.Any(Function(x) x.PropertyName.Equals(lSqlProperty)) Then
                    Dim lRndvIeSqlInstance As New RndvIeSql With {.IE = aInfoField.ID.Value, .VERSION = aInfoField.ObjectVersion.Value, .SQLTEXT = aInfoField.SqlValue}
                    lRndvIeSqlInstance.WHAT = What.AddInfofieldSql.ToString
                    Session.Context.RndvIeSql.AddFast(Session.Context, lRndvIeSqlInstance)
                    'The Lookup type is changed to sql automatically when the InfoField sql value is set
                    aInfoField.LookUpPtr = LookUpPtrIE.Sql
                End If
                'Save the referenced object (when DisplayType= 5 or non-empty referencedObject)
                If aInfoField.DisplayType = DisplayType.ReferenceOtherObject OrElse Not String.IsNullOrEmpty(aInfoField.ReferencedObject) OrElse aInfoField.ReferencedObjectType <> Nothing Then
                    ' A reference row is written for every ReferenceOtherObject field, and for
                    ' other types whenever a reference or a reference type is set. The type is
                    ' stored by its name.
                    Dim lReference As New RndvIeReference With {
                     .IE = aInfoField.ID.Value,
                     .VERSION = aInfoField.ObjectVersion.Value,
                     .REFERENCE = aInfoField.ReferencedObject,
                     .OBJECT_TYPE = aInfoField.ReferencedObjectType.ToString
                     }

                    ' The audit text is attached directly to the reference row through
                    ' SetInfoFieldDefAudit, which uses the referenced object's short description.
                    lReference.WHAT = What.AddInfofieldReferencedObject.ToString
                    'The RndvIeReference object cannot be connected to the RndvIe object, so we need to add the audit trail handling here
                    SetInfoFieldDefAudit(lReference, aInfoField)
                    Session.Context.RndvIeReference.AddFast(Session.Context, lReference)
                End If
                ' Clearing the caller's old access rights means UpdateInfoField, which passes
                ' aOldInfoField.AccessRights right after this returns, treats every access right
                ' as new.
                aOldInfoField.AccessRights = New List(Of InterfacesModel.AccessRightDTO)()
                ' Blank post actions are stored as Nothing, the same way an existing row's
                ' POSTACTION_CF is normalized further down.
                If String.IsNullOrWhiteSpace(aInfoField.PostAction) Then
                    aInfoField.PostAction = Nothing
                End If
                'The old infofield is passed for auditing only when the id has changed
                If aInfoField.ID = aOldInfoField.ID Then
                    ' With an unchanged id no old definition is passed, and InsertInfoFieldRecord
                    ' audits a plain add. A changed id, for example one UpdateInfoField has just
                    ' replaced from 0, passes the old DTO and audits a new version against it.
                    InsertInfoFieldRecord(aInfoField, Nothing, Nothing)
                Else
                    InsertInfoFieldRecord(aInfoField, Nothing, aOldInfoField)
                End If
                ' The rest of the method edits an existing row and is skipped for inserts.
                Exit Sub
            End If

            ' For an existing row the SQL text is updated in place, or added when this version had
            ' no SQL row yet.
            If aComparisonResult.Differences.Any(Function(x) x.PropertyName.Equals(lSqlProperty)) Then
                Dim lRndvIeSqlInstance = Session.Context.RndvIeSql.FindFast(Session.Context, aInfoField.ID, aInfoField.ObjectVersion)
                If lRndvIeSqlInstance IsNot Nothing Then
                    lRndvIeSqlInstance.SQLTEXT = aInfoField.SqlValue
                    lRndvIeSqlInstance.WHAT = What.AddInfofieldSql.ToString
                    ' Writes the edited values back into the entry's current values.
                    Session.Context.Entry(lRndvIeSqlInstance).CurrentValues.SetValues(lRndvIeSqlInstance)
                Else
                    lRndvIeSqlInstance = New RndvIeSql With {.IE = aInfoField.ID.Value, .VERSION = aInfoField.ObjectVersion.Value, .SQLTEXT = aInfoField.SqlValue}
                    lRndvIeSqlInstance.WHAT = What.AddInfofieldSql.ToString
                    Session.Context.RndvIeSql.AddFast(Session.Context, lRndvIeSqlInstance)
                End If
            End If

            ' if the referenced object changed, update RndvIeReference
            If aComparisonResult.Differences.Any(
                        Function(x) x.PropertyName.Equals(".ReferencedObject") OrElse
                                    x.PropertyName.Equals(".ReferencedObjectType") OrElse
                                    x.PropertyName.Equals("ReferencedObject") OrElse
                                    x.PropertyName.Equals("ReferencedObjectType")) Then
                ' The comparer's property names are matched both with and without a leading dot. A
                ' changed reference or type updates the existing reference row or adds a new one,
                ' and both are audited as a modify.
                Dim lRndvIeReferenceInstance = Session.Context.RndvIeReference.FindFast(Session.Context, aInfoField.ID, aInfoField.ObjectVersion)
                If lRndvIeReferenceInstance IsNot Nothing Then
                    lRndvIeReferenceInstance.REFERENCE = aInfoField.ReferencedObject
                    lRndvIeReferenceInstance.OBJECT_TYPE = aInfoField.ReferencedObjectType.ToString
                    lRndvIeReferenceInstance.WHAT = What.ModifyInfofieldReferencedObject.ToString
                    'The RndvIeReference object cannot be connected to the RndvIe object, so we need to add the audit trail handling here
                    SetInfoFieldDefAudit(lRndvIeReferenceInstance, aInfoField)
                    Session.Context.Entry(lRndvIeReferenceInstance).CurrentValues.SetValues(lRndvIeReferenceInstance)
                Else
                    Dim lReference As New RndvIeReference With {
                        .IE = aInfoField.ID.Value,
                        .VERSION = aInfoField.ObjectVersion.Value,
                        .REFERENCE = aInfoField.ReferencedObject,
                        .OBJECT_TYPE = aInfoField.ReferencedObjectType.ToString
                        }

                    lReference.WHAT = What.ModifyInfofieldReferencedObject.ToString
                    'The RndvIeReference object cannot be connected to the RndvIe object, so we need to add the audit trail handling here
                    SetInfoFieldDefAudit(lReference, aInfoField)
                    Session.Context.RndvIeReference.AddFast(Session.Context, lReference)
                End If
            End If

            'save new infofield data
            Dim lUpdatedInfoField As New InterfacesModel.InfoFieldFullDTO
            ' The stored row is mapped to a DTO, SetObjectDifferenceOnly applies the comparison
            ' result to that DTO, and the DTO is then mapped back onto the tracked row.
            CustomMapper.Map(lRndvIeInstance, lUpdatedInfoField)
            'extract the differences in the entity only
            aComparisonResult.SetObjectDifferenceOnly(lUpdatedInfoField)
            ' Update the new instance with the entity changes.
            CustomMapper.Map(lUpdatedInfoField, lRndvIeInstance)

            'When the sample life cycle has changed, take the active version of the new sample life cycle.
            Dim lSampleLifeCycleIDProperty As String = "SampleLifeCycleID"
            ' A new sample life cycle id also resets SC_LC_VERSION to that life cycle's active
            ' version; -1 is passed as the version, as in every GetActiveVersion call here.
            If aComparisonResult.Differences.Any(Function(x) x.PropertyName.Equals(lSampleLifeCycleIDProperty)) Then
                Dim lVersion = VersionValidator.GetActiveVersion(Of RndvLc)(aInfoField.SampleLifeCycleID, -1)
                lRndvIeInstance.SC_LC_VERSION = lVersion
            End If

            If String.IsNullOrWhiteSpace(lRndvIeInstance.POSTACTION_CF) Then
                lRndvIeInstance.POSTACTION_CF = Nothing
            End If
            ' Protected, hidden and mandatory keep Yes or No and turn any other value into No,
            ' while InheritAttribute only turns Undefined into No. They are set after the mapping
            ' above, so these values win over it.
            lRndvIeInstance.IS_PROTECTED = If(aInfoField.IsProtected = ThreeState.Yes OrElse aInfoField.IsProtected = ThreeState.No, aInfoField.IsProtected, ThreeState.No)
            lRndvIeInstance.HIDDEN = If(aInfoField.IsHidden = ThreeState.Yes OrElse aInfoField.IsHidden = ThreeState.No, aInfoField.IsHidden, ThreeState.No)
            lRndvIeInstance.MANDATORY = If(aInfoField.IsMandatory = ThreeState.Yes OrElse aInfoField.IsMandatory = ThreeState.No, aInfoField.IsMandatory, ThreeState.No)
            lRndvIeInstance.INHERIT_AU = If(aInfoField.InheritAttribute = ThreeState.Undefined, ThreeState.No, aInfoField.InheritAttribute)
            ' Every save of an existing row is audited as a modify.
            lRndvIeInstance.WHAT = What.ModifyInfofield.ToString
            Session.Context.Entry(lRndvIeInstance).CurrentValues.SetValues(lRndvIeInstance)
        End Sub
        ''' <summary>
        ''' Builds the audit properties for a reference row: the info field's short description, the
        ''' reference type name, and, under REFERENCE, a description of the referenced object.
        ''' Worksheet and info field references hold numeric ids, which are parsed with the
        ''' invariant culture and resolved to the first matching SHORT_DESC, or empty when nothing
        ''' matches. A non-numeric id makes Convert.ToDecimal throw FormatException. MethodCell
        ''' references are used as they are, and any other type gives an empty REFERENCE.
        ''' </summary>
        Private Sub SetInfoFieldDefAudit(lReference As RndvIeReference, aInfoField As InterfacesModel.InfoFieldFullDTO)
            'Add record on infofieldreference, infofielddefinition, infofield
            Dim lOldObjectShortDesc As String = String.Empty
            Dim lAuditProperties As New Dictionary(Of String, Object)
            lAuditProperties.Add("SHORT_DESC", aInfoField.ShortDescription)
            lAuditProperties.Add("OBJECT_TYPE", lReference.OBJECT_TYPE)

            Select Case lReference.OBJECT_TYPE
                Case "WorksheetDetails"
                    Dim lWorksheetId = Convert.ToDecimal(lReference.REFERENCE, CultureInfo.InvariantCulture)
                    Dim lWTShortDesc = (From x In Session.Context.RndvWt Where x.WT = lWorksheetId).FirstOrDefault
                    lOldObjectShortDesc = If(lWTShortDesc IsNot Nothing, lWTShortDesc.SHORT_DESC, String.Empty)
                Case "SampleInfoField"
                    Dim lInfoFieldId = Convert.ToDecimal(lReference.REFERENCE, CultureInfo.InvariantCulture)
                    ' An info field id can have several version rows, and the first one found
                    ' supplies the description.
                    Dim lIEShortDesc = (From x In Session.Context.RndvIe Where x.IE = lInfoFieldId).FirstOrDefault
                    lOldObjectShortDesc = If(lIEShortDesc IsNot Nothing, lIEShortDesc.SHORT_DESC, String.Empty)
                Case "MethodCell"
                    lOldObjectShortDesc = lReference.REFERENCE
            End Select
            lAuditProperties.Add("REFERENCE", lOldObjectShortDesc)
            ' The WHAT already set on the row selects the audit text, and no previous row is
            ' passed.
            lReference.SetAuditWhatDescription(lReference.WHAT, Session, Nothing, lAuditProperties)
        End Sub
        ''' <summary>
        ''' maintains INFOFIELD specific attributes
        ''' </summary>
        ''' <param name="aNewInfoField"></param>
        ''' <param name="aBaseEntityVersion"></param>
        ''' <param name="aOldInfoField"></param>
        Private Sub InsertInfoFieldRecord(aNewInfoField As InterfacesModel.InfoFieldFullDTO, Optional aBaseEntityVersion As Decimal? = Nothing, Optional aOldInfoField As InterfacesModel.InfoFieldFullDTO = Nothing)
            ' Two entities are involved. lInfoField becomes the new row, while lRndvIeInstance is
            ' filled only from the old DTO, as the previous state for a new-version audit.
            Dim lInfoField As New RndvIe
            Dim lRndvIeInstance As New RndvIe
            'Map lRndvIEDTO to rndvie_instance 
            CustomMapper.Map(aNewInfoField, lInfoField)
            ' The uniqueness check runs in a separate session created from the current one. A
            ' short description already used by another id, compared case-insensitively, stops the
            ' insert; rows of the same id are excluded, so new versions can keep their
            ' description.
            Using lSession = SessionFactoryLocator.Factory.Create(Session)
                If (From lIe In lSession.Context.RndvIe Where lIe.SHORT_DESC.ToLower = lInfoField.SHORT_DESC.ToLower AndAlso lIe.IE <> lInfoField.IE Select lIe).Any Then
                    'saving FAILED  
                    Throw New RnD.Common.Exceptions.BusinessException(GetTranslatedException("SameObjectShortDesc"))
                End If
            End Using
            ' Every inserted row starts in the initial configurational status, and ACTIVE and
            ' ALLOW_MODIFY are copied from it. Single throws InvalidOperationException unless
            ' exactly one such status row exists.
            Dim lSs = (From x In Session.Context.RndvSs Where x.SS = RnD.Common.Constant.DBConstants.INITIAL_CONFIGURATIONAL_STATUS Select x).Single
            ' The access right comes from the DTO's AccessRight, replacing what the mapper set.
            lInfoField.AR = aNewInfoField.AccessRight
            lInfoField.ALLOW_MODIFY = lSs.ALLOW_MODIFY
            lInfoField.ACTIVE = lSs.ACTIVE
            ' Defaults for values the DTO left empty: alignment L, a fixed default value type, and
            ' life cycle 1000006 for both LC and SC_LC.
            lInfoField.ALIGN = If(lInfoField.ALIGN IsNot Nothing, lInfoField.ALIGN, "L")
            lInfoField.DEF_VAL_TP = If(lInfoField.DEF_VAL_TP = DefaultValueType.Undefined, DefaultValueType.Fixed, lInfoField.DEF_VAL_TP)
            lInfoField.IS_PROTECTED = If(aNewInfoField.IsProtected = ThreeState.Yes OrElse aNewInfoField.IsProtected = ThreeState.No, aNewInfoField.IsProtected, ThreeState.No)
            lInfoField.HIDDEN = If(aNewInfoField.IsHidden = ThreeState.Yes OrElse aNewInfoField.IsHidden = ThreeState.No, aNewInfoField.IsHidden, ThreeState.No)
            lInfoField.MANDATORY = If(aNewInfoField.IsMandatory = ThreeState.Yes OrElse aNewInfoField.IsMandatory = ThreeState.No, aNewInfoField.IsMandatory, ThreeState.No)
            lInfoField.LC = If(lInfoField.LC IsNot Nothing, lInfoField.LC, 1000006)
            lInfoField.SC_LC = If(lInfoField.SC_LC IsNot Nothing, lInfoField.SC_LC, 1000006)
            ' Both life cycle versions are always set to the active version of their life cycle,
            ' whatever the DTO carried.
            Dim lLcVersion = VersionValidator.GetActiveVersion(Of RndvLc)(lInfoField.LC, -1)
            Dim lSCLcVersion = VersionValidator.GetActiveVersion(Of RndvLc)(lInfoField.SC_LC, -1)
            lInfoField.LC_VERSION = lLcVersion
            lInfoField.SC_LC_VERSION = lSCLcVersion
            lInfoField.INHERIT_AU = If(aNewInfoField.InheritAttribute = ThreeState.Undefined, ThreeState.No, aNewInfoField.InheritAttribute)
            lInfoField.SS = RnD.Common.Constant.DBConstants.INITIAL_CONFIGURATIONAL_STATUS
            ' Only CreateNewVersion passes a base version, and the audit then records which
            ' version the copy was made from.
            If aBaseEntityVersion.HasValue Then
                Dim lAuditProperties As New Dictionary(Of String, Object)
                lAuditProperties.Add(WhatDescriptionProperties.BaseEntityVersion.GetDescription, aBaseEntityVersion)
                lInfoField.SetAuditWhatDescription(What.AddInfofieldFromBaseVersion.GetDescription, Session, Nothing, lAuditProperties)
            End If
            ' A plain add is audited as AddInfofield unless the field is a reference type or
            ' carries a referenced object; in that case WHAT is not changed here.
            If aOldInfoField Is Nothing Then
                If Not aNewInfoField.DisplayType = DisplayType.ReferenceOtherObject AndAlso String.IsNullOrEmpty(aNewInfoField.ReferencedObject) Then
                    lInfoField.WHAT = What.AddInfofield.ToString
                End If
            Else
                ' With an old definition, the insert is audited as a new version, using the old
                ' DTO mapped onto a blank entity as the previous state.
                lInfoField.WHAT = What.CreateNewVersionofInfofield.ToString
                CustomMapper.Map(aOldInfoField, lRndvIeInstance)
                lInfoField.SetAuditWhatDescription(lInfoField.WHAT, Session, lRndvIeInstance, Nothing)
            End If

            ' The row is only added to the context. Callers look it up afterwards with FindFast to
            ' attach attributes and value lists.
            Session.Context.RndvIe.AddFast(Session.Context, lInfoField)
        End Sub
        ''' <summary>
        ''' Old value list entries are forced out when the format switches into the non-localizable
        ''' fixed-length text format, that is, when the new format starts with that format's
        ''' description and the old one is blank or does not. For example, changing from C to such a
        ''' format gives True, while both in that format, or a new format of C, gives False.
        ''' </summary>
        Private Sub UpdateValueListEntries(aNewInfoField As InterfacesModel.InfoFieldFullDTO, aOldInfoField As InterfacesModel.InfoFieldFullDTO, lRndvIeInstance As RndvIe)
            Dim lForceDeleteOldItems As Boolean
            Dim lIsNewFormatStartsWithOrNull As Boolean = Not String.IsNullOrWhiteSpace(aNewInfoField.Format) AndAlso aNewInfoField.Format.StartsWith(Format.NonLocalizableFixedLengthText.GetDescription)
            Dim lIsOldFormatStartsWithOrNull As Boolean = String.IsNullOrWhiteSpace(aOldInfoField.Format) OrElse Not aOldInfoField.Format.StartsWith(Format.NonLocalizableFixedLengthText.GetDescription)
            lForceDeleteOldItems = If(lIsNewFormatStartsWithOrNull, lIsOldFormatStartsWithOrNull, False)
            ' The old list is used only when both DTOs have the same id. For a definition that has
            ' just received a new id, the old list is empty, so every entry counts as new.
            DefinitionValueList.Update(If(aNewInfoField.ValueList IsNot Nothing, aNewInfoField.ValueList, New InterfacesModel.ValueList(Of InterfacesModel.ValueListBaseDTO)), If(aOldInfoField.ValueList IsNot Nothing AndAlso aNewInfoField.ID = aOldInfoField.ID, aOldInfoField.ValueList, New InterfacesModel.ValueList(Of InterfacesModel.ValueListBaseDTO)), aNewInfoField.SqlValue, lRndvIeInstance, DefinitionValueList.GetValueListType(aNewInfoField.LookUpPtr), lForceDeleteOldItems)
        End Sub

        ''' <summary>
        ''' Copies each RndvIeLang row of the parent version to the current version of the same
        ''' field, keeping language, short description, display title and value. The rows are only
        ''' added to the context here.
        ''' </summary>
        Private Sub AddTranslationsToStandardProperties(aParentID As Decimal?, aParentVersion As Decimal?, aCurrentVersion As Decimal?)
            'find out the info objects
            Dim lTranslation = From x In Session.Context.RndvIeLang Where x.IE = aParentID.Value AndAlso x.VERSION = aParentVersion.Value
            'add the translations to the correct version standard property
            For Each lItem In lTranslation
                Dim lNewTranslation As New RndvIeLang With {.IE = lItem.IE,
                                                            .VERSION = aCurrentVersion.Value,
                                                            .LANG_ID = lItem.LANG_ID,
                                                            .SHORT_DESC = lItem.SHORT_DESC,
                                                            .DSP_TITLE = lItem.DSP_TITLE,
                                                            .IEVALUE = lItem.IEVALUE
                                                           }
                Session.Context.RndvIeLang.Add(lNewTranslation)
            Next
        End Sub
#End Region

#Region "Properties"

        ''' <summary>
        ''' Created on first use with this object's Session and reused afterwards; the other helper
        ''' properties below follow the same pattern.
        ''' </summary>
        Private ReadOnly Property DefinitionAccessRights As InfoFieldDefinitionAccessRights
            Get
                If _mInfoFieldDefinitionAccessRights Is Nothing Then
                    _mInfoFieldDefinitionAccessRights = New InfoFieldDefinitionAccessRights(Session)
                End If
                Return _mInfoFieldDefinitionAccessRights
            End Get
        End Property

        Private ReadOnly Property DefinitionAttributes As InfoFieldDefinitionAttributes
            Get
                If _mDefinitionAttributes Is Nothing Then
                    _mDefinitionAttributes = New InfoFieldDefinitionAttributes(Session)
                End If
                Return _mDefinitionAttributes
            End Get
        End Property

        Private ReadOnly Property DefinitionValueList As InfoFieldDefinitionValueList
            Get
                If _mDefinitionValueList Is Nothing Then
                    _mDefinitionValueList = New InfoFieldDefinitionValueList(Session)
                End If
                Return _mDefinitionValueList
            End Get
        End Property

        Private ReadOnly Property InfoFieldLayouts As IInfoFieldLayouts
            Get
                If _InfoFieldLayouts Is Nothing Then
                    _InfoFieldLayouts = New InfoFieldLayouts(Session)
                End If
                Return _InfoFieldLayouts
            End Get
        End Property

        ''' <summary>
        ''' This property and ComponentList read from the same container held in _mBelmebex, which
        ''' is created once from the Session on first use.
        ''' </summary>
        Private ReadOnly Property ParameterSpecificationSet As RnD.BusinessLayer.Interfaces.ISpecificationInfoFieldParameterSpecSet
            Get
                If _mBelmebex Is Nothing Then
                    _mBelmebex = New BelmebexIoCContainer(Session).Instance
                End If
                Return _mBelmebex.InfoFieldParameterSpecSet
            End Get
        End Property

        Private ReadOnly Property ComponentList As IInfoFieldComponentList
            Get
                If _mBelmebex Is Nothing Then
                    _mBelmebex = New BelmebexIoCContainer(Session).Instance
                End If
                Return _mBelmebex.InfoFieldComponentList
            End Get
        End Property

#End Region

    End Class

End Namespace
