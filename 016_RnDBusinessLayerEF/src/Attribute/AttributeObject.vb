' Builds, reads, versions and saves attribute definitions held in the RndvAu table, passing them
' to callers as AttributeDTO objects. Reads either project rows straight into a DTO (GetHeader) or
' map whole entities through CustomMapper, and writes go back through InsertAttribute for new rows
' or UpdateAttributeRecord for existing ones. Value lists go to a lazily created
' AttributeValueList that shares this object's Session, and translations go through MultiLanguage.
' A typical edit loads a DTO with GetFull, lets the caller change a copy, and passes both copies
' to UpdateAttribute, which compares them to decide what to write.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.Common.Enums
Imports RnD.Model.EF.ExtensionMethods

Namespace Attribute
  Partial Public Class AttributeObject
    Inherits Base.BusinessObject
    Implements RnD.BusinessLayer.Interfaces.IAttribute

    ''' <summary>
    ''' The session supplies the EF context that every query and write in this class runs against.
    ''' </summary>
    Public Sub New(aSession As Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection))
      MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' Returns an unsaved DTO prefilled with defaults. Only the new ID is taken from the sequence
    ''' at this point; no entity is added to the context.
    ''' </summary>
    Friend Function CreateNewAttribute() As Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO Implements IAttribute.CreateNewAttribute
      Dim lAttributeDto = New Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO
      Dim lAttributeEf = New Global.RnD.Model.EF.RndvAu
      ' The object row with OBJECT = 1 supplies the default life cycle and history flag. The
      ' results of this lookup and the three that follow are dereferenced without checks, so each
      ' must find a row.
      Dim lObject = Session.Context.RndvObjects.Where(Function(lDef) lDef.OBJECT = 1).Select(Function(lDef) lDef).FirstOrDefault
      ' The status a new attribute starts in is the target of the default life cycle's transition
      ' that leaves status 1000002.
      Dim lTr = Session.Context.RndvLcTr.Where(Function(lSs) lSs.LC = lObject.DEF_LC AndAlso lSs.SS_FROM = 1000002).Select(Function(lSs) lSs).FirstOrDefault
      ' The status row reached by that transition supplies the ACTIVE and ALLOW_MODIFY values
      ' copied below.
      Dim lStatus = Session.Context.RndvSs.Where(Function(lFlags) lFlags.SS = lTr.SS_TO).Select(Function(lFlags) lFlags).FirstOrDefault
      ' Only the active row of the default life cycle is used, so LC_VERSION and the life cycle
      ' name match the version currently in force.
      Dim lLc = Session.Context.RndvLc.Where(Function(lLifeCycle) lLifeCycle.LC = lObject.DEF_LC And lLifeCycle.ACTIVE = NullableBool.True).Select(Function(lLifeCycle) lLifeCycle).FirstOrDefault

      lAttributeEf.AU = SequenceGenerator.GetSequence(Of Global.RnD.Model.EF.RndvAu)()
      lAttributeEf.ACTIVE = lStatus.ACTIVE
      lAttributeEf.ALLOW_MODIFY = lStatus.ALLOW_MODIFY
      lAttributeEf.LC = lObject.DEF_LC
      lAttributeEf.LC_VERSION = lLc.VERSION
      lAttributeEf.LOG_HS = lObject.LOG_HS
      lAttributeEf.SS = lTr.SS_TO
      ' New attributes start at version 1. UpdateAttribute treats version 1 together with ID 0 as
      ' a new item.
      lAttributeEf.VERSION = 1
      lAttributeEf.INHERIT_AU = Global.RnD.Common.Enums.ThreeState.No
      lAttributeEf.FORMAT = "C20"

      ' The defaults are set on an entity first so that CustomMapper produces the DTO in the same
      ' shape as one read from the database.
      CustomMapper.Map(lAttributeEf, lAttributeDto)

      lAttributeDto.LifeCycleDescription = lLc.NAME
      lAttributeDto.LookUpPtr = "Sql"
      ' An empty list rather than Nothing, so callers can add entries straight away.
      lAttributeDto.ValueList = New Global.RnD.BusinessLayer.Interfaces.Model.ValueList(Of Global.RnD.BusinessLayer.Interfaces.Model.ValueListBaseDTO)()

      Return lAttributeDto
    End Function

    ''' <summary>
    ''' Copies an existing attribute version into the next free version number, carrying over its
    ''' value list and, in some cases, its translations.
    ''' </summary>
    Friend Function CreateNewVersion(aId As Decimal?, aVersion As Decimal?) As Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO Implements IAttribute.CreateNewVersion
      ' All three fill flags are True, so the copy includes the value list (including fixed-list
      ' translations) and the SQL text.
      Dim lAttribute = GetFull(aId, aVersion, True, True, True)
      ' The effective dates are cleared so the new version does not inherit the validity window of
      ' the one it was copied from.
      lAttribute.EffectiveFrom = Nothing
      lAttribute.EffectiveTill = Nothing

      Dim lOldVersion = lAttribute.ObjectVersion
      ' The source version number is kept in lOldVersion before being replaced, because
      ' InsertAttribute records it in the audit description as the base version.
      lAttribute.ObjectVersion = VersionValidator.GetNextPossibleVersion(Of Global.RnD.Model.EF.RndvAu)(aId)

      ' A next version below 2 is rejected, so a copy can never take number 1, which
      ' CreateNewAttribute gives to new attributes.
      If lAttribute.ObjectVersion < 2 Then
        Throw New Exception(GetTranslatedException("GetMaxVersionAttribute"))
      End If

      ' No old DTO is passed, so WHAT is set to CREATEITEM. The base version still adds the
      ' CREATENEWATTRIBUTEVERSION audit description.
      Me.InsertAttribute(lAttribute, lOldVersion)

      Dim lLob = Session.Context.RndvAu.FindFast(Session.Context, lAttribute.ID, lAttribute.ObjectVersion)
      ' The old list passed is empty, so every entry of the copied list is compared against
      ' nothing and written for the new version. The format-change flag is fixed to False.
      AttributeValueList.Update(If(lAttribute.ValueList IsNot Nothing, lAttribute.ValueList, New Global.RnD.BusinessLayer.Interfaces.Model.ValueList(Of Global.RnD.BusinessLayer.Interfaces.Model.ValueListBaseDTO)()), New Global.RnD.BusinessLayer.Interfaces.Model.ValueList(Of Global.RnD.BusinessLayer.Interfaces.Model.ValueListBaseDTO)(), lAttribute.SqlValue, lLob, lAttribute.ValueListType, False)

      ' Translations are copied only when the new number is more than one above the source.
      ' Example: copying version 2 to version 5 gives 5 - 2 = 3 and copies version 2's language
      ' rows to version 5; copying version 2 to version 3 gives 1 and copies nothing.
      If lAttribute.ObjectVersion - aVersion > 1 Then
        AddTranslationsToStandardProperties(aId, aVersion, lAttribute.ObjectVersion)
      End If
      Return lAttribute
    End Function

    ''' <summary>
    ''' Finds the one version of the attribute that has ALLOW_MODIFY = 2 and ACTIVE = False, or
    ''' returns Nothing. aId must have a value, and SingleOrDefault throws if more than one row
    ''' matches.
    ''' </summary>
    Friend Function GetEditableVersion(aId As Decimal?) As Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO Implements IAttribute.GetEditableVersion
      Dim lAttributeEf = Session.Context.RndvAu.SingleOrDefault(Function(x) x.AU = aId.Value AndAlso
                                                                         x.ALLOW_MODIFY = 2 AndAlso
                                                                         x.ACTIVE = NullableBool.False)

      If lAttributeEf Is Nothing Then Return Nothing

      Dim lAttributeDto = New Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO
      CustomMapper.Map(lAttributeEf, lAttributeDto)

      Return lAttributeDto
    End Function

    ''' <summary>
    ''' Returns only active rows. IDs without an active row are left out rather than causing an
    ''' error, so the result can be shorter than aId.
    ''' </summary>
    Friend Function GetAttributeList(aId As List(Of Decimal)) As List(Of Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO) Implements IAttribute.GetList
      Return Session.Context.RndvAu.Where(Function(x) aId.Contains(x.AU) AndAlso
                                                      x.ACTIVE = NullableBool.True).
                                     Select(CustomMapper.RndvAu_Dto).ToList
    End Function

    ''' <summary>
    ''' A version of -1 means "use the active version". The optional flags control how much of the
    ''' value list is loaded.
    ''' </summary>
    Friend Function GetFull(aAttributeId As Decimal, aAttributeVersion As Decimal, Optional aFillSqlValueList As Boolean = True, Optional aFillFixedValueListTranslations As Boolean = False, Optional aFillValueList As Boolean = True) As Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO Implements IAttribute.GetFull
      If aAttributeVersion = -1 Then
        ' VersionValidator resolves the -1 sentinel to the active version before anything is read.
        aAttributeVersion = VersionValidator.GetActiveVersion(Of Global.RnD.Model.EF.RndvAu)(aAttributeId, -1)
      End If

      Dim lAttributeDto = Me.GetHeader(aAttributeId, aAttributeVersion)
      Dim lAttributeEf = Session.Context.RndvAu.FindFast(Session.Context, aAttributeId, aAttributeVersion)
      ' The list is filled only when aFillValueList is True and either SQL lists are requested or
      ' the type is Table. Example: with aFillSqlValueList = False and an Sql-type attribute, the
      ' condition fails and an empty list is set.
      If (aFillSqlValueList OrElse lAttributeDto.ValueListType = Global.RnD.Common.Enums.ValueListType.Table) AndAlso aFillValueList Then
        lAttributeDto.ValueList = AttributeValueList.FillValueList(lAttributeEf, lAttributeDto.ValueListType, Nothing, lAttributeEf.FORMAT, aFillFixedValueListTranslations, False)
      Else
        lAttributeDto.ValueList = New Global.RnD.BusinessLayer.Interfaces.Model.ValueList(Of Global.RnD.BusinessLayer.Interfaces.Model.ValueListBaseDTO)()
      End If

      ' The SQL text is set only for Sql-type lists, and other types get Nothing. This is
      ' independent of whether the value list itself was filled above.
      lAttributeDto.SqlValue = If(lAttributeDto.ValueListType = Global.RnD.Common.Enums.ValueListType.Sql, AttributeValueList.GetSqlStatement(lAttributeEf), Nothing)

      ' Translations are read after the header fields are set, because MultiLanguage works from
      ' the DTO passed to it.
      lAttributeDto.Translations = MultiLanguage.GetTranslations(lAttributeDto)
      lAttributeDto.LocalizableProperties = MultiLanguage.GetProperties(lAttributeDto)

      Return lAttributeDto
    End Function

    ''' <summary>
    ''' Projects one row straight into a DTO inside the query. It returns Nothing when no row has
    ''' this ID and version.
    ''' </summary>
    Private Function GetHeader(aAttributeId As Decimal, aAttributeVersion As Decimal) As Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO
      ' Value and OriginalValue both start as the stored DEFAULT_VALUE, so a later comparison
      ' finds no change until a caller edits Value.
      Return Session.Context.RndvAu.Where(Function(lUvau) lUvau.AU = aAttributeId AndAlso
                                                          lUvau.VERSION = aAttributeVersion).
                                    Select(Function(lUvau) New Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO With
                                                         {.Active = lUvau.ACTIVE,
                                                          .AllowModify = lUvau.ALLOW_MODIFY,
                                                          .AllowsNewValues = lUvau.NEW_VAL_ALLOWED,
                                                          .ObjectVersion = lUvau.VERSION,
                                                          .CfValue = lUvau.CF_VALUE,
                                                          .DefaultValue = lUvau.DEFAULT_VALUE,
                                                          .Value = lUvau.DEFAULT_VALUE,
                                                          .OriginalValue = lUvau.DEFAULT_VALUE,
                                                          .Description = lUvau.DESCRIPTION,
                                                          .ShortDescription = lUvau.SHORT_DESC,
                                                          .EffectiveFrom = lUvau.EFFECTIVE_FROM,
                                                          .EffectiveTill = lUvau.EFFECTIVE_TILL,
                                                          .Format = lUvau.FORMAT,
                                                          .ID = lUvau.AU,
                                                          .IsProtected = lUvau.IS_PROTECTED,
                                                          .IsSingleValued = lUvau.SINGLE_VALUED,
                                                          .IsStoredInDb = lUvau.STORE_DB,
                                                          .InheritAttributes = lUvau.INHERIT_AU,
                                                          .RunMode = lUvau.RUN_MODE,
                                                          .Service = lUvau.SERVICE,
                                                          .Status = lUvau.SS,
                                                          .StatusStyle1 = If(lUvau.RndvSs IsNot Nothing, lUvau.RndvSs.SS_STYLE1, Nothing),
                                                          .StatusDescription = If(lUvau.RndvSs IsNot Nothing, lUvau.RndvSs.DESCRIPTION, Nothing),
                                                          .LifeCycle = lUvau.LC,
                                                          .LifeCycleDescription = If(lUvau.RndvLc IsNot Nothing, lUvau.RndvLc.DESCRIPTION, Nothing),
                                                          .LifeCycleVersion = lUvau.LC_VERSION,
                                                          .LogHistory = lUvau.LOG_HS,
                                                          .ValueListType = lUvau.VALUE_LIST_TP,
                                                          .CommentRequired = lUvau.COMMENT_REQUIRED
                                                         }).
                                    FirstOrDefault
    End Function

    ''' <summary>
    ''' Looks up an attribute by its exact short description, then returns the header of its active
    ''' version.
    ''' </summary>
    Function GetActiveHeader(aShortDesc As String) As Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO Implements RnD.BusinessLayer.Interfaces.IAttribute.GetActiveHeader
      ' A missing match yields the Decimal default 0, which the next line turns into an
      ' AttributeNotFound error.
      Dim lAU = Session.Context.RndvAu.Where(Function(x) x.SHORT_DESC.Equals(aShortDesc)).Select(Function(x) x.AU).FirstOrDefault
      If lAU = 0 Then Throw New Global.RnD.Common.Exceptions.BusinessException(GetTranslatedException("AttributeNotFound"))

      Dim lVersion = VersionValidator.GetActiveVersion(Of Global.RnD.Model.EF.RndvAu)(lAU, -1)

      Return GetHeader(lAU, lVersion)
    End Function

    ''' <summary>
    ''' Saves the differences between aNewAttribute and aOldAttribute. How much may change depends
    ''' on the stored ALLOW_MODIFY of the old version.
    ''' </summary>
    Friend Sub UpdateAttribute(aNewAttribute As Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO, aOldAttribute As Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO) Implements IAttribute.UpdateAttribute
      Dim lValueListEx As Boolean
      Dim lComparer = Utilities.CompareObjectsUtils.GetObjectComparer(GetType(Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO))
      Dim lIsNewItem = False

      ' ID and ObjectVersion must both have values, since .Value throws otherwise. Version 1 with
      ' ID 0 marks an attribute not yet in the database, which gets its ID here.
      If aNewAttribute.ObjectVersion.Value = 1 AndAlso aNewAttribute.ID.Value = 0 Then
        aNewAttribute.ID = SequenceGenerator.GetSequence(Of Global.RnD.Model.EF.RndvAu)
        lIsNewItem = True
      End If

      If Not lIsNewItem Then
        Dim lAuStatus = Session.Context.RndvAu.Where(Function(lAu) lAu.AU = aOldAttribute.ID AndAlso
                                                                   lAu.VERSION = aOldAttribute.ObjectVersion).
                                               Select(Function(lAu) New With {.StatusAllowModify = lAu.ALLOW_MODIFY}).SingleOrDefault

        ' When the old row exists and ALLOW_MODIFY is not 2, only translations and value-list
        ' entries may change. A missing row falls through to the full update in the Else branch.
        If lAuStatus IsNot Nothing AndAlso lAuStatus.StatusAllowModify <> 2 Then
          Dim lTranslationsExist As Boolean = lComparer.Compare(aNewAttribute.Translations, aOldAttribute.Translations).Differences.Any
          ' lValueListEx stays False when either side's ValueList is Nothing, so in that case only
          ' a translation change can satisfy the check below.
          If aNewAttribute.ValueList IsNot Nothing AndAlso aOldAttribute.ValueList IsNot Nothing Then lValueListEx = lComparer.Compare(aNewAttribute.ValueList.Values, aOldAttribute.ValueList.Values).Differences.Any

          ' With neither translations nor value list changed, the save is refused as ReadOnlyItem,
          ' even if other header fields differ.
          If Not lTranslationsExist AndAlso Not lValueListEx Then
            Throw New Global.RnD.Common.Exceptions.BusinessException(GetTranslatedException("ReadOnlyItem"))
          End If

          If lTranslationsExist Then MultiLanguage.UpdateTranslations(aNewAttribute)
          If lValueListEx Then
            UpdateValueListEntries(aNewAttribute, aOldAttribute)
          Else
            ' If only translations differed, they were already written above, and the method ends
            ' without touching the record or the value list.
            Exit Sub
          End If
        Else
          ' The full compare drives which fields UpdateAttributeRecord copies. The value list and
          ' translations are written afterwards whether or not the header changed.
          Dim lResult = lComparer.Compare(aNewAttribute, aOldAttribute)
          If lResult.Differences.Any Then
            UpdateAttributeRecord(aNewAttribute, lResult, aOldAttribute)
          End If

          UpdateValueListEntries(aNewAttribute, aOldAttribute)
          MultiLanguage.UpdateTranslations(aNewAttribute)
        End If
      Else
        ' New items take the same path as editable ones. The record is inserted through
        ' UpdateAttributeRecord because no row exists yet for the freshly drawn ID.
        Dim lResult = lComparer.Compare(aNewAttribute, aOldAttribute)
        If lResult.Differences.Any Then
          UpdateAttributeRecord(aNewAttribute, lResult, aOldAttribute)
        End If

        UpdateValueListEntries(aNewAttribute, aOldAttribute)
        MultiLanguage.UpdateTranslations(aNewAttribute)
      End If
    End Sub

    ''' <summary>
    ''' Yes on the attribute always inherits. No inherits only when the entity flag is Yes. Any
    ''' other attribute value returns False. Example: attribute No with entity Yes returns True;
    ''' attribute NotSpecified with entity Yes returns False.
    ''' </summary>
    Friend Function InheritAttributeDefinedOnEntityLevel(aEntityFlag As Global.RnD.Common.Enums.ThreeState, lAttributeFlag As Global.RnD.Common.Enums.ThreeState) As Boolean
      Select Case lAttributeFlag
        Case Global.RnD.Common.Enums.ThreeState.No
          If aEntityFlag = Global.RnD.Common.Enums.ThreeState.Yes Then
            Return True
          End If
        Case Global.RnD.Common.Enums.ThreeState.Yes
          Return True
      End Select

      Return False
    End Function

    ''' <summary>
    ''' The attribute flag decides first: Yes returns True and values other than Yes or No return
    ''' False. Under No, the link flag decides, and only NotSpecified on the link falls back to the
    ''' entity flag. Example: attribute No, link NotSpecified, entity Yes returns True.
    ''' </summary>
    Friend Function InheritAttributeDefinedOnLinkLevel(aEntityFlag As Global.RnD.Common.Enums.ThreeState, lAttributeFlag As Global.RnD.Common.Enums.ThreeState, aLinkFlag As Global.RnD.Common.Enums.ThreeState) As Boolean
      Select Case lAttributeFlag
        Case Global.RnD.Common.Enums.ThreeState.No
          Select Case aLinkFlag
            Case Global.RnD.Common.Enums.ThreeState.No
              Return False
            Case Global.RnD.Common.Enums.ThreeState.Yes
              Return True
            Case Global.RnD.Common.Enums.ThreeState.NotSpecified
              If aEntityFlag = Global.RnD.Common.Enums.ThreeState.Yes Then
                Return True
              Else
                Return False
              End If
          End Select
        Case Global.RnD.Common.Enums.ThreeState.Yes
          Return True
      End Select

      Return False
    End Function

    ''' <summary>
    ''' The stored row is read at the version chosen by GetCorrectVersion, not necessarily
    ''' aAttribute.ObjectVersion.
    ''' </summary>
    Friend Sub FillValueList(ByRef aAttribute As Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO)
      Dim lRndvVl As Global.RnD.Model.EF.RndvAu = Session.Context.RndvAu.FindFast(Session.Context, aAttribute.ID, AttributeValueList.GetCorrectVersion(Of Global.RnD.Model.EF.RndvAu)(aAttribute.ID, aAttribute.ObjectVersion))

      Dim lAttribute = New Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO
      ' The row is mapped into a temporary DTO only to read its stored ValueListType. The SQL text
      ' below is decided by aAttribute's own ValueListType instead.
      CustomMapper.Map(lRndvVl, lAttribute)
      aAttribute.ValueList = AttributeValueList.FillValueList(lRndvVl, lAttribute.ValueListType, Nothing, lRndvVl.FORMAT, False, False)
      aAttribute.SqlValue = If(aAttribute.ValueListType = Global.RnD.Common.Enums.ValueListType.Sql, AttributeValueList.GetSqlStatement(lRndvVl), Nothing)
    End Sub

    ''' <summary>
    ''' Wraps FillValueList with a DTO that carries only ID and version, and returns just the list.
    ''' </summary>
    Friend Function GetValueListForAttribute(aId As Decimal, aVersion As Decimal) As Global.RnD.BusinessLayer.Interfaces.Model.ValueList(Of Global.RnD.BusinessLayer.Interfaces.Model.ValueListBaseDTO) Implements IAttribute.GetValueListForAttribute
      Dim lAttribute = New Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO With {.ID = aId,
                                                    .ObjectVersion = aVersion
                                                   }

      Me.FillValueList(lAttribute)

      Return lAttribute.ValueList
    End Function

    ''' <summary>
    ''' Inserts when no row exists at the new ID and version. Otherwise it writes only the compared
    ''' differences onto the stored entity and normalises its flags.
    ''' </summary>
    Private Sub UpdateAttributeRecord(aNewAttribute As Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO, aComparisonResult As KellermanSoftware.CompareNetObjects.ComparisonResult, aOldAttribute As Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO)
      Dim lAttributeEf = Session.Context.RndvAu.FindFast(Session.Context, aNewAttribute.ID, aNewAttribute.ObjectVersion)

      If lAttributeEf Is Nothing Then
        'New Version has to be created in the database
        If aNewAttribute.ID = aOldAttribute.ID Then
          InsertAttribute(aNewAttribute, Nothing, Nothing)
        Else
          InsertAttribute(aNewAttribute, Nothing, aOldAttribute)
        End If
      Else
        Dim lAttributeDto = New Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO
        CustomMapper.Map(lAttributeEf, lAttributeDto)
        ' Starting from the stored values and applying only the differences keeps fields the
        ' caller did not change from being overwritten by stale DTO values.
        ExtensionMethods.SetObjectDifferenceOnly(aComparisonResult, lAttributeDto)
        CustomMapper.Map(lAttributeDto, lAttributeEf)

        ' LC_VERSION is always refreshed to the life cycle's active version, whatever the DTO
        ' carried.
        Dim lLcVersion = VersionValidator.GetActiveVersion(Of Global.RnD.Model.EF.RndvLc)(lAttributeDto.LifeCycle, -1)
        lAttributeEf.LC_VERSION = lLcVersion

        ' Flags that are neither Yes nor No are stored as No. Example: NotSpecified becomes No.
        lAttributeEf.IS_PROTECTED = If(aNewAttribute.IsProtected = Global.RnD.Common.Enums.ThreeState.Yes OrElse aNewAttribute.IsProtected = Global.RnD.Common.Enums.ThreeState.No, aNewAttribute.IsProtected, Global.RnD.Common.Enums.ThreeState.No)

        ' Unlike InsertAttribute, an unrecognised SINGLE_VALUED becomes Nothing here rather than
        ' True.
        lAttributeEf.SINGLE_VALUED = If(aNewAttribute.IsSingleValued = Global.RnD.Common.Enums.NullableBool.True OrElse aNewAttribute.IsSingleValued = Global.RnD.Common.Enums.NullableBool.False, aNewAttribute.IsSingleValued, Nothing)

        ' An unrecognised NEW_VAL_ALLOWED becomes True, the same default InsertAttribute uses.
        lAttributeEf.NEW_VAL_ALLOWED = If(aNewAttribute.AllowsNewValues = Global.RnD.Common.Enums.NullableBool.True OrElse aNewAttribute.AllowsNewValues = Global.RnD.Common.Enums.NullableBool.False, aNewAttribute.AllowsNewValues, Global.RnD.Common.Enums.NullableBool.True)

        lAttributeEf.INHERIT_AU = If(aNewAttribute.InheritAttributes = Global.RnD.Common.Enums.ThreeState.Yes OrElse aNewAttribute.InheritAttributes = Global.RnD.Common.Enums.ThreeState.No, aNewAttribute.InheritAttributes, Global.RnD.Common.Enums.ThreeState.No)

        lAttributeEf.WHAT = Global.RnD.Common.Enums.What.UPDATEITEM.ToString
        ' An empty format leaves the stored FORMAT unchanged instead of clearing it.
        If Not String.IsNullOrEmpty(lAttributeDto.Format) Then
          lAttributeEf.FORMAT = lAttributeDto.Format
        End If

        Session.Context.Entry(lAttributeEf).CurrentValues.SetValues(lAttributeEf)
      End If
    End Sub

    ''' <summary>
    ''' Maps the DTO to a new entity, forces the initial status and normalised flags, adds audit
    ''' data and checks that the short description is unique before adding the entity.
    ''' </summary>
    Private Sub InsertAttribute(aNewAttribute As Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO, Optional aBaseEntityVersion As Decimal? = Nothing, Optional aOldAttribute As Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO = Nothing)
      Dim lAttributeEf = New Global.RnD.Model.EF.RndvAu
      CustomMapper.Map(aNewAttribute, lAttributeEf)

      ' Single throws unless exactly one status row has the initial configurational status. Its
      ' ACTIVE and ALLOW_MODIFY are copied, whatever the DTO held.
      Dim lStatus = Session.Context.RndvSs.Where(Function(lSs) lSs.SS = RnD.Common.Constant.DBConstants.INITIAL_CONFIGURATIONAL_STATUS).Select(Function(lSs) lSs).Single
      lAttributeEf.ALLOW_MODIFY = lStatus.ALLOW_MODIFY
      lAttributeEf.ACTIVE = lStatus.ACTIVE
      lAttributeEf.SS = RnD.Common.Constant.DBConstants.INITIAL_CONFIGURATIONAL_STATUS

      ' The life cycle version is the active one for the mapped LC, not one supplied by the
      ' caller.
      Dim lLifeCycleVersion = VersionValidator.GetActiveVersion(Of Global.RnD.Model.EF.RndvLc)(lAttributeEf.LC, -1)
      lAttributeEf.LC_VERSION = lLifeCycleVersion

      ' Unrecognised values default to No for IS_PROTECTED and INHERIT_AU and to True for
      ' SINGLE_VALUED and NEW_VAL_ALLOWED.
      lAttributeEf.IS_PROTECTED = If(aNewAttribute.IsProtected = Global.RnD.Common.Enums.ThreeState.Yes OrElse aNewAttribute.IsProtected = Global.RnD.Common.Enums.ThreeState.No, aNewAttribute.IsProtected, Global.RnD.Common.Enums.ThreeState.No)

      lAttributeEf.SINGLE_VALUED = If(aNewAttribute.IsSingleValued = Global.RnD.Common.Enums.NullableBool.True OrElse aNewAttribute.IsSingleValued = Global.RnD.Common.Enums.NullableBool.False, aNewAttribute.IsSingleValued, Global.RnD.Common.Enums.NullableBool.True)

      lAttributeEf.NEW_VAL_ALLOWED = If(aNewAttribute.AllowsNewValues = Global.RnD.Common.Enums.NullableBool.True OrElse aNewAttribute.AllowsNewValues = Global.RnD.Common.Enums.NullableBool.False, aNewAttribute.AllowsNewValues, Global.RnD.Common.Enums.NullableBool.True)

      lAttributeEf.INHERIT_AU = If(aNewAttribute.InheritAttributes = Global.RnD.Common.Enums.ThreeState.Yes OrElse aNewAttribute.InheritAttributes = Global.RnD.Common.Enums.ThreeState.No, aNewAttribute.InheritAttributes, Global.RnD.Common.Enums.ThreeState.No)

      ' A base version adds a BaseEntityVersion entry to the audit description. WHAT is still
      ' chosen below only by whether an old attribute was passed.
      If aBaseEntityVersion.HasValue Then
        Dim lAdditionalProps = New Dictionary(Of String, Object)
        lAdditionalProps.Add(Global.RnD.Common.Enums.WhatDescriptionProperties.BaseEntityVersion.GetDescription(), aBaseEntityVersion)
        lAttributeEf.SetAuditWhatDescription(Global.RnD.Common.Enums.What.CREATENEWATTRIBUTEVERSION.GetDescription(), Session, Nothing, lAdditionalProps)
      End If

      If aOldAttribute Is Nothing Then
        lAttributeEf.WHAT = Global.RnD.Common.Enums.What.CREATEITEM.ToString
      Else
        ' The old DTO is mapped to an entity because SetAuditWhatDescription takes the previous
        ' state as a RndvAu.
        Dim lOldAttribute = New Global.RnD.Model.EF.RndvAu
        CustomMapper.Map(aOldAttribute, lOldAttribute)

        lAttributeEf.WHAT = Global.RnD.Common.Enums.What.CREATENEWVERSION.ToString
        lAttributeEf.SetAuditWhatDescription(lAttributeEf.WHAT, Session, lOldAttribute, Nothing)
      End If

      ' Short descriptions must be unique regardless of case across different attributes. Rows
      ' sharing this AU, such as its other versions, are excluded from the check.
      If Session.Context.RndvAu.Where(Function(lAu) lAu.SHORT_DESC.ToLower = lAttributeEf.SHORT_DESC.ToLower AndAlso lAu.AU <> lAttributeEf.AU).Select(Function(lAu) lAu).Any Then
        Throw New Global.RnD.Common.Exceptions.BusinessException(GetTranslatedException("SameObjectShortDesc"))
      End If

      ' A non-empty DTO format overrides whatever the mapping produced.
      If Not String.IsNullOrEmpty(aNewAttribute.Format) Then
        lAttributeEf.FORMAT = aNewAttribute.Format
      End If

      Session.Context.RndvAu.AddFast(Session.Context, lAttributeEf)
    End Sub

    ''' <summary>
    ''' Writes value-list changes for the entity at the new ID and version, and flags when the
    ''' format has just switched to the non-localizable fixed-length format.
    ''' </summary>
    Private Sub UpdateValueListEntries(aNewAttribute As Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO, aOldAttribute As Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO)
      Dim lAttributeEf = Session.Context.RndvAu.FindFast(Session.Context, aNewAttribute.ID, aNewAttribute.ObjectVersion)

      Dim lNumberIsformatted = Not String.IsNullOrWhiteSpace(aNewAttribute.Format) AndAlso aNewAttribute.Format.StartsWith(Utilities.Format.NonLocalizableFixedLengthText.GetDescription)
      Dim lNumberIsNotFormatted = String.IsNullOrWhiteSpace(aOldAttribute.Format) OrElse Not aOldAttribute.Format.StartsWith(Utilities.Format.NonLocalizableFixedLengthText.GetDescription)
      ' True only when the new format starts with the NonLocalizableFixedLengthText prefix and the
      ' old one is blank or lacks it. Example: old "C20" and new prefixed format gives True; both
      ' prefixed gives False.
      Dim lChangeFormatOnNumber = If(Not lNumberIsformatted, False, lNumberIsNotFormatted)

      ' The old list is used as the baseline only when both DTOs have the same ID. Otherwise the
      ' new list is compared against an empty one.
      AttributeValueList.Update(If(aNewAttribute.ValueList IsNot Nothing, aNewAttribute.ValueList, New Global.RnD.BusinessLayer.Interfaces.Model.ValueList(Of Global.RnD.BusinessLayer.Interfaces.Model.ValueListBaseDTO)()), If(aOldAttribute.ValueList IsNot Nothing AndAlso aNewAttribute.ID = aOldAttribute.ID, aOldAttribute.ValueList, New Global.RnD.BusinessLayer.Interfaces.Model.ValueList(Of Global.RnD.BusinessLayer.Interfaces.Model.ValueListBaseDTO)()), aNewAttribute.SqlValue, lAttributeEf, aNewAttribute.ValueListType, lChangeFormatOnNumber)
    End Sub

    ''' <summary>
    ''' Copies every language row of the parent version to aCurrentVersion under the same AU,
    ''' keeping short description, description and default value. Both versions must have values.
    ''' </summary>
    Private Sub AddTranslationsToStandardProperties(aParentID As Decimal?, aParentVersion As Decimal?, aCurrentVersion As Decimal?)
      Dim lTranslations = Session.Context.RndvAuLang.Where(Function(x) x.AU = aParentID.Value AndAlso
                                                                       x.VERSION = aParentVersion.Value)
      For Each lTr In lTranslations
        Dim lNewTrans = New Global.RnD.Model.EF.RndvAuLang With {.AU = lTr.AU,
                                                   .VERSION = aCurrentVersion.Value,
                                                   .LANG_ID = lTr.LANG_ID,
                                                   .SHORT_DESC = lTr.SHORT_DESC,
                                                   .DESCRIPTION = lTr.DESCRIPTION,
                                                   .DEFAULT_VALUE = lTr.DEFAULT_VALUE
                                                  }
        Session.Context.RndvAuLang.Add(lNewTrans)
      Next
    End Sub

    ''' <summary>
    ''' Created on first access with this object's Session and then reused for every later call.
    ''' </summary>
    Private mAttributeValueList As AttributeValueList
    Private ReadOnly Property AttributeValueList As AttributeValueList
      Get
        If mAttributeValueList Is Nothing Then mAttributeValueList = New AttributeValueList(Session)
        Return mAttributeValueList
      End Get
    End Property
  End Class
End Namespace
