' Reads and writes the value lists attached to a parent entity: fixed lists stored as TListEntity
' rows, SQL-driven lists stored as one TSqlEntity holding SQL text, and lookup lists read from
' RndvLu. On the read path, FillValueList picks a source from the format prefix and the list type,
' and per-row conversion of SQL results goes through LocalizaedSqlSelector. On the write path,
' Update compares new and old DTOs and calls Save, which adds, updates or removes entities through
' AddValue and UpdateValue and stamps each with an audit WHAT description. Translations for every
' kind of list are written through UpdateSqlValueList, where language id 1 is handled as the text
' of the main value property. DbSets and helpers are created lazily from the Session and then
' cached, and WasQueried records parents already fetched so empty fixed lists are not queried
' again.
Imports System.Data.Entity
Imports System.Globalization
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.MultiColumn
Imports RnD.BusinessLayer.EF.QueryObject
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.QueryObject
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.Model
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.DataLocalization
Imports RnD.Model.EF.ExtensionMethods
Imports LorriVio.Logger

Namespace ValueList
    Partial Public MustInherit Class ValueListBase(Of TListEntity As {Class, IAuditable,
                                           IHasLanguageEntity, New},
                                              TSqlEntity As {Class,
                                              IAuditable, IEntityWithSQLValue, New},
     TParentEntity As {IHasSqlEntity(Of TSqlEntity), IHasLocalizableValue})
        Inherits Base.BusinessObject

#Region "Protected Properties"

        ''' <summary>
        ''' Name of the VALUE property of IHasLocalizableValue, set once in the shared constructor
        ''' and paired with LookUpMainValuePropertyName when
        ''' LanguageCreator.GetDefaultLanguageProperty picks the property that holds
        ''' default-language text.
        ''' </summary>
        Protected Shared Property GeneralMainValuePropertyName As String

        ''' <summary>
        ''' Name of RndvLu.STRING_VAL, the lookup counterpart of GeneralMainValuePropertyName,
        ''' passed alongside it wherever the default-language property is resolved.
        ''' </summary>
        Protected Shared Property LookUpMainValuePropertyName As String

#End Region

#Region "Private Properties"

        ''' <summary>
        ''' Backing fields for the lazy properties below; each stays Nothing until first use and is
        ''' then reused for the lifetime of this object.
        ''' </summary>
        Private mListDbSet As DbSet(Of TListEntity)

        Private mSqlDbSet As DbSet(Of TSqlEntity)

        Private mSqlMethod As SqlQueryMethods

        Private mMultiColumnValueList As MultiColumnValueList

        ''' <summary>
        ''' Resolved from Session.Context on first access and cached, so it stays bound to the
        ''' context the session held at that moment.
        ''' </summary>
        Private ReadOnly Property ListDbSet As DbSet(Of TListEntity)
            Get
                If mListDbSet Is Nothing Then
                    mListDbSet = Session.Context.Set(Of TListEntity)()

                End If
                Return mListDbSet
            End Get
        End Property

        Private ReadOnly Property SqlDbSet As DbSet(Of TSqlEntity)
            Get
                If mSqlDbSet Is Nothing Then
                    mSqlDbSet = Session.Context.Set(Of TSqlEntity)()

                End If
                Return mSqlDbSet
            End Get
        End Property

        ''' <summary>
        ''' Query helper handed to SqlQueryReaderHelper in FillInLocalizedValueList; created once
        ''' per instance.
        ''' </summary>
        Private ReadOnly Property SqlMethods As SqlQueryMethods
            Get
                If mSqlMethod Is Nothing Then
                    mSqlMethod = New SqlQueryMethods(Session)
                End If
                Return mSqlMethod
            End Get
        End Property

        ''' <summary>
        ''' Builds the SQL statement for a parent in GetSqlStatement; created once per instance.
        ''' </summary>
        Private ReadOnly Property MultiColumnValueList As MultiColumnValueList
            Get
                If mMultiColumnValueList Is Nothing Then
                    mMultiColumnValueList = New MultiColumnValueList(Session)
                End If
                Return mMultiColumnValueList
            End Get
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Runs once for each closed generic type; the property names come from lambdas, so they
        ''' follow any rename of VALUE or STRING_VAL.
        ''' </summary>
        Shared Sub New()
            GeneralMainValuePropertyName = Utils.GetPropertyName(Of IHasLocalizableValue, String)(Function(y) y.VALUE)
            LookUpMainValuePropertyName = Utils.GetPropertyName(Of RndvLu, String)(Function(y) y.STRING_VAL)
        End Sub

        ''' <summary>
        ''' Creates the lists of parent identifications that WasQueried reads and appends to, so
        ''' every new instance starts with no parent marked as queried.
        ''' </summary>
        Public Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
            mQueriedValueList = New List(Of Double)
            mQueriedValueListLang = New List(Of Double)
        End Sub

#End Region

#Region "Internal Functions"

        ''' <summary>
        ''' Returns the Seq of the lookup row whose LU equals aLookup and whose NUM_VAL equals
        ''' aNumVal, e.g. lookup "X" with 2.0 gives the Seq of that row. Tracked entries are
        ''' searched before the database, SingleOrDefault throws when more than one row matches, and
        ''' a BusinessException is raised when none does.
        ''' </summary>
        Friend Function ResolveLookUpSeqFromNumVal(ByVal aLookup As String, ByVal aNumVal As Double) As Decimal
            Dim lLookUpString As RndvLu = Session.Context.RndvLu.Local.SingleOrDefault(Function(x) aLookup.Equals(x.LU) AndAlso
                x.NUM_VAL.HasValue AndAlso aNumVal.Equals(x.NUM_VAL.Value))
            ' Local only holds entries already loaded into the context, so a miss there falls
            ' through to a database query.
            If lLookUpString Is Nothing Then
                lLookUpString = Session.Context.RndvLu.SingleOrDefault(Function(x) aLookup.Equals(x.LU) AndAlso
                    aNumVal.Equals(x.NUM_VAL.Value))

                If lLookUpString Is Nothing Then
                    Throw New BusinessException(
                        "LookUp entry for value '" & aLookup & "' with numeric value '" & aNumVal & "' not found")
                End If
            End If
            Return lLookUpString.Seq
        End Function

        ''' <summary>
        ''' Saves only when the comparer finds differences between the new and old DTO lists, or
        ''' always for SQL lists. Save removes matched entries from aOldValues, so the caller's list
        ''' is changed. Translations are removed afterwards only on request.
        ''' </summary>
        Friend Sub Update(ByVal aNewValues As IEnumerable(Of ValueListBaseDTO),
                          ByVal aOldValues As IList(Of ValueListBaseDTO), ByVal aSqlValue As String,
                          ByVal aParentInstance As TParentEntity, ByVal aLookUpType As ValueListType,
                          Optional ByVal aRemoveValueListTranslations As Boolean = False)

            ' SQL lists skip the comparison result because their content is the aSqlValue text,
            ' which is not part of the compared DTO lists.
            If CompareObjectsUtils.GetObjectComparer().Compare(aNewValues, aOldValues).Differences.Any OrElse
                aLookUpType = ValueListType.Sql Then
                Save(aNewValues, aOldValues, aSqlValue, aLookUpType, aParentInstance)
            End If

            If aRemoveValueListTranslations Then
                RemoveValueListTranslations(aParentInstance, aLookUpType)
            End If

        End Sub

        ''' <summary>
        ''' Writes translations for the selected value of aValueList onto aEntity. The format comes
        ''' from the entity, or from the parent when the entity's format is blank. Its first
        ''' character selects the path: "c" for SQL lists or multi-language fixed lists, "l" for
        ''' lookups, where the rest of the format is the lookup name (e.g. "lCOLOR" gives lookup
        ''' "COLOR"). Any other format leaves the entity untouched.
        ''' </summary>
        Friend Sub UpdateLocalizableValues(ByVal aEntity As IHasLocalizableValue, ByVal aParentEntity As TParentEntity,
                                           ByVal aValueList As IValueList, ByVal aValueListType As ValueListType,
                                           Optional ByVal aAllLang As Boolean = False)

            If aEntity IsNot Nothing Then
                ' With no parent, the entity's own format is used even when it is blank, and a
                ' blank format then stops the update at the next check.
                Dim lFormat As String = If(aParentEntity IsNot Nothing AndAlso
                                           String.IsNullOrWhiteSpace(aEntity.Format),
                                           aParentEntity.Format, aEntity.Format)
                If aValueList IsNot Nothing AndAlso
                    aValueList.SelectedValue IsNot Nothing AndAlso
                    Not String.IsNullOrWhiteSpace(lFormat) Then

                    ' Lowered first, so "C" and "c" take the same branch.
                    Select Case (Char.ToLower(lFormat(0)))
                        Case "c"c
                            If aValueListType = ValueListType.Sql Then
                                UpdateSqlValueList(aEntity, aValueList, aEntity.VALUE)
                            ElseIf aParentEntity IsNot Nothing AndAlso aValueListType = ValueListType.List AndAlso
                                aValueList.IsMultiLang Then

                                UpdateFixedValueList(aEntity, aParentEntity, aValueList, aAllLang)
                            End If
                        Case "l"c
                            ' Sequence.Value throws when the selected value carries no sequence.
                            UpdateLocalizableLookUpValues(aEntity, lFormat.Substring(1), aValueList.SelectedValue.Sequence.Value,
                                                          aAllLang)
                    End Select
                End If
            End If

        End Sub

        ''' <summary>
        ''' Gathers the RndvLuLang texts for one lookup entry (LU plus SEQ) as language-id and text
        ''' pairs. The current session language is left out unless aAllLang is set. The pairs are
        ''' then written onto aEntity through UpdateSqlValueList.
        ''' </summary>
        Friend Sub UpdateLocalizableLookUpValues(ByVal aEntity As IHasLocalizableValue, ByVal aLookUp As String,
                                                 ByVal aSeq As Decimal, Optional ByVal aAllLang As Boolean = False)

            ' ToList runs the query here so the projection below runs in memory and can call
            ' Decimal.ToInt32.
            Dim lTranslatedLookupList = (From lEntityTranslations In Session.Context.RndvLuLang
                                        Where (lEntityTranslations.LU = aLookUp AndAlso lEntityTranslations.SEQ = aSeq) AndAlso
                      (aAllLang OrElse lEntityTranslations.LANG_ID <> Session.LanguageId)).ToList()

            Dim lTranslatedLookupConverted As List(Of CustomKeyValuePair(Of Integer, String)) = (
                    From x In lTranslatedLookupList
                    Select New CustomKeyValuePair(Of Integer, String)(Decimal.ToInt32(x.LanguageId), x.STRING_VAL)).ToList()

            ' When the session language is 1, no key-1 pair is added, so aEntity.VALUE stays the
            ' main value in UpdateSqlValueList.
            If Session.LanguageId <> 1 Then
                Dim lDefaultVal = Session.Context.RndvLu.FindFast(Session.Context, aLookUp, aSeq)

                If lDefaultVal IsNot Nothing Then
                    ' Adds the default text from RndvLu as key 1, which UpdateSqlValueList turns
                    ' into the main value of the entity.
                    lTranslatedLookupConverted.Add(New CustomKeyValuePair(Of Integer, String)(1,
                                           LanguageCreator.GetDefaultLanguageProperty(GetType(RndvLu),
                                           GeneralMainValuePropertyName, LookUpMainValuePropertyName).GetValue(
                                           lDefaultVal).ToString()))
                End If
            End If

            ' Wraps the pairs in a temporary ValueList because UpdateSqlValueList reads
            ' translations only from SelectedValue.LocalizedValues.
            Dim lValueList = New ValueList(Of ValueListBaseDTO)
            lValueList.SelectedValue = New ValueListBaseDTO With {.LocalizedValues = lTranslatedLookupConverted}

            UpdateSqlValueList(aEntity, lValueList, aEntity.VALUE)
        End Sub

        ''' <summary>
        ''' Returns lookup values when the format starts with the lookup prefix. Otherwise it
        ''' returns the fixed list for List types, or the result of running the parent's SQL for Sql
        ''' types. A blank SQL statement, or any other list type, yields an empty ValueList.
        ''' </summary>
        Friend Function FillValueList(ByVal aParentInstance As TParentEntity, ByVal aValueListType As ValueListType,
                                      Optional ByVal aContext As IHasInfocardsAndAttributes = Nothing,
                                      Optional ByVal aFormat As String = Nothing,
                                      Optional ByVal aIncludeFixedValueListTranslations As Boolean = False,
                                      Optional ByVal aForceRefresh As Boolean = False) _
                                      As ValueList(Of ValueListBaseDTO)

            Dim lResult = New ValueList(Of ValueListBaseDTO)

            ' Substring(1) drops only the first character, so the prefix is taken as one character
            ' and the rest is the lookup name.
            If Not String.IsNullOrEmpty(aFormat) AndAlso aFormat.StartsWith(Utilities.Format.Lookup.GetDescription()) Then
                Return GetLookUpValues(aFormat.Substring(1))
            Else

                If aValueListType = ValueListType.List Then
                    lResult = GetFixedValueList(aParentInstance, aIncludeFixedValueListTranslations, aForceRefresh)
                ElseIf aValueListType = ValueListType.Sql Then
                    Dim lSqlStatement As String = GetSqlStatement(aParentInstance)

                    If Not String.IsNullOrWhiteSpace(lSqlStatement) Then
                        lResult = FillInLocalizedValueList(lSqlStatement, aFormat, aContext)
                    End If

                End If
            End If

            Return lResult
        End Function

        ''' <summary>
        ''' A Nothing parent gives Nothing, which FillValueList treats like a blank statement and
        ''' answers with an empty list.
        ''' </summary>
        Friend Function GetSqlStatement(ByVal aParentInstance As TParentEntity) As String
            If aParentInstance Is Nothing Then
                Return Nothing
            End If
            Return MultiColumnValueList.GetSqlStatement(Of TSqlEntity, TParentEntity)(aParentInstance)
        End Function

        ''' <summary>
        ''' Lists the entries of one lookup, ordered by Seq, with Seq, STRING_VAL and NUM_VAL mapped
        ''' onto the DTO. Tracked entries are tried first and the database is queried only when none
        ''' are tracked. The result is always flagged as multi-language.
        ''' </summary>
        Friend Function GetLookUpValues(ByVal aLookUp As String) As ValueList(Of ValueListBaseDTO)

            Dim lValueList As ValueList(Of ValueListBaseDTO) =
                    (From x In Session.Context.RndvLu.Local
                     Where x.LU = aLookUp
                    Order By x.Seq
                    Select New ValueListBaseDTO With {
            .Sequence = x.Seq,
            .Value_S = x.STRING_VAL,
            .Value_F = x.NUM_VAL}).ToList()

            ' Any tracked entry for this lookup suppresses the database query, so only the rows
            ' already loaded are returned in that case.
            If lValueList.Count = 0 Then
                lValueList =
                    (From x In Session.Context.RndvLu
                     Where x.LU = aLookUp
                    Order By x.Seq
                    Select New ValueListBaseDTO With {
            .Sequence = x.Seq,
            .Value_S = x.STRING_VAL,
            .Value_F = x.NUM_VAL}).ToList()
            End If

            lValueList.IsMultiLang = True
            Return lValueList


        End Function

        ''' <summary>
        ''' Returns a closure over the reader helper and the flag, so GetQueryResult can convert
        ''' each row with LocalizaedSqlSelector.
        ''' </summary>
        Friend Function GetLocalizedValueListSelector(ByVal aQuerySelector As SqlQueryReaderHelper,
                                                      ByVal aIsLocalizable As Boolean) _
                                                      As Func(Of IDataReader, ValueListBaseDTO)
            Return Function(x As IDataReader) LocalizaedSqlSelector(aQuerySelector, x, aIsLocalizable)
        End Function

#End Region

#Region "Private functions"

        ''' <summary>
        ''' For List types, each new DTO is matched to an old one by Sequence and added or updated,
        ''' and then its translations are written with audit. The SQL definition of the parent is
        ''' then removed. Old DTOs left unmatched are deleted at the end. For Sql types, the single
        ''' SQL entity is added or updated. Every entity change sets WHAT and audit parameters
        ''' before the DbSet call.
        ''' </summary>
        Private Sub Save(ByVal aNewValues As IEnumerable(Of ValueListBaseDTO), ByVal aOldValues As IList(Of ValueListBaseDTO),
                         ByVal aSqlValue As String, ByVal aLookUpType As ValueListType, ByVal aParentInstance As TParentEntity)


            Select Case aLookUpType
                Case ValueListType.List
                    Dim lValueList As New ValueList(Of ValueListBaseDTO)
                    lValueList.IsMultiLang = True

                    For Each lNewSpec In aNewValues
                        ' Matching uses Sequence.Value, so each DTO on both sides must carry a
                        ' sequence.
                        Dim lOldValue = aOldValues.FirstOrDefault(Function(aX) aX.Sequence.Value.Equals(lNewSpec.Sequence.Value))
                        If lOldValue IsNot Nothing Then
                            ' Removing the match is what leaves aOldValues holding only the
                            ' entries with no new counterpart, which the final loop deletes.
                            aOldValues.Remove(lOldValue)
                            ' Clears the old DTO's translations so that, with the new DTO's also
                            ' hidden below, UpdateValue compares only the main fields.
                            lOldValue.LocalizedValues = Nothing
                        End If

                        Dim lItemFromDatabase As TListEntity = GetListEntity(aParentInstance, lNewSpec)

                        ' UpdateSqlValueList reads translations from SelectedValue, so it must
                        ' point at the DTO being saved.
                        lValueList.SelectedValue = lNewSpec
                        Dim lLocalizedValues = lNewSpec.LocalizedValues
                        ' Hidden during the add or update so CustomMapper and the comparer see
                        ' only the main fields; restored right after.
                        lNewSpec.LocalizedValues = Nothing

                        If lItemFromDatabase Is Nothing Then
                            AddValue(lNewSpec, String.Empty, aLookUpType, aParentInstance)
                        Else
                            UpdateValue(lNewSpec, lOldValue, aSqlValue, lItemFromDatabase, aLookUpType, aParentInstance)
                        End If

                        lNewSpec.LocalizedValues = lLocalizedValues
                        ' The audit text uses SHORT_DESC of the parent and falls back to DSP_TITLE
                        ' when that is empty; the same fallback recurs throughout the class.
                        Dim lParentShortDesc As String =
                             aParentInstance.GetValueByPropertyName(SHORT_DESC, False)
                        If String.IsNullOrEmpty(lParentShortDesc) Then
                            lParentShortDesc = aParentInstance.GetValueByPropertyName("DSP_TITLE", False)
                        End If

                        ' For a new item, GetListEntity is asked again after AddValue has added
                        ' the row, and the translations are written onto the entity it returns.
                        Dim lSqlTextEntity As TListEntity = If(lItemFromDatabase IsNot Nothing,
                                                              lItemFromDatabase, GetListEntity(aParentInstance, lNewSpec))

                        ' Passes aInsertAudit as True, so each translation inserted or updated
                        ' here gets its own audit entry. Value_S is the main value unless a key-1
                        ' translation replaces it.
                        UpdateSqlValueList(lSqlTextEntity, lValueList, lNewSpec.Value_S,
                                           aParentInstance.Format, True, lParentShortDesc)

                    Next

                    ' After a fixed list is saved, any SQL definition stored for the same parent
                    ' is marked as updated, audited and removed.
                    Dim lEntity As TSqlEntity = GetSqlEntity(aParentInstance)

                    If lEntity IsNot Nothing Then
                        lEntity.WHAT = GetUpdatedState()
                        Dim lAuditParams As New Dictionary(Of String, Object)
                        lAuditParams.Add(SHORT_DESC, aParentInstance.GetValueByPropertyName(SHORT_DESC, False))
                        lEntity.SetAuditWhatDescription(lEntity.WHAT, Session, Nothing, lAuditParams)
                        SqlDbSet.RemoveFast(Session.Context, lEntity)
                    End If

                    ' Entries still in aOldValues had no new counterpart; their entities pass
                    ' through UpdateSqlValueList with the list built above before the loop below
                    ' removes them.
                    If aOldValues IsNot Nothing AndAlso aOldValues.Count > 0 Then
                        For Each lOldSpec In aOldValues
                            Dim lEntityFromDb = GetListEntity(aParentInstance, lOldSpec)
                            If lEntityFromDb IsNot Nothing Then
                                UpdateSqlValueList(lEntityFromDb, lValueList, lOldSpec.Value_S)
                            End If
                        Next
                    End If

                ' A parent has at most one SQL entity: it is created when missing, otherwise
                ' UpdateValue replaces or re-stamps it.
                Case ValueListType.Sql
                    Dim lEntity As TSqlEntity = GetSqlEntity(aParentInstance)
                    If lEntity Is Nothing Then
                        AddValue(Nothing, aSqlValue, aLookUpType, aParentInstance)
                    Else
                        UpdateValue(Nothing, Nothing, aSqlValue, lEntity, aLookUpType, aParentInstance)
                    End If
            End Select

            ' Deletes each remaining old DTO that still has an entity, after an update audit
            ' carrying its value and the parent description. This loop needs aOldValues to be set.
            For Each lItem In (From lOldSpec In aOldValues
                               Select lItemFromDatabase = GetListEntity(aParentInstance, lOldSpec)
                               Where lItemFromDatabase IsNot Nothing)
                lItem.WHAT = What.ValueListUpdate.GetDescription
                Dim lAuditParams As New Dictionary(Of String, Object)
                ' The audit value prefers VALUE and falls back to VALUE_S.
                Dim lValue As String = lItem.GetValueByPropertyName(VALUE, False)

                If String.IsNullOrEmpty(lValue) Then
                    lValue = lItem.GetValueByPropertyName("VALUE_S", False)
                End If

                lAuditParams.Add(VALUE, lValue)

                Dim lParentShortDesc As String =
                    aParentInstance.GetValueByPropertyName(SHORT_DESC, False)
                If String.IsNullOrEmpty(lParentShortDesc) Then
                    lParentShortDesc = aParentInstance.GetValueByPropertyName("DSP_TITLE", False)
                End If

                lAuditParams.Add(SHORT_DESC, lParentShortDesc)
                lItem.SetAuditWhatDescription(lItem.WHAT, Session, Nothing, lAuditParams)
                ListDbSet.RemoveFast(Session.Context, lItem)
            Next


        End Sub

        ''' <summary>
        ''' Inserts a new entity for the parent: for List types the DTO's fields are mapped onto a
        ''' new TListEntity, and for Sql types a new TSqlEntity gets the SQL text. Both get their
        ''' keys from MapEntityKeys and an insert or created audit before AddFast.
        ''' </summary>
        Private Sub AddValue(ByVal aNewValue As ValueListBaseDTO, ByVal aSqlValue As String,
                             ByVal aLookUpType As ValueListType, ByVal aParentInstance As TParentEntity)

            Select Case aLookUpType
                Case ValueListType.List
                    Dim item As New TListEntity
                    ' Mapping comes before MapEntityKeys, so the parent's keys win over any key
                    ' values carried by the DTO.
                    Common.CustomMapper.Map(aNewValue, item)
                    MapEntityKeys(item, aParentInstance)
                    item.WHAT = What.ValueListInsert.GetDescription()
                    Dim lAuditParams As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
                    Dim lParentShortDesc As String = aParentInstance.GetValueByPropertyName(SHORT_DESC, False)

                    If String.IsNullOrEmpty(lParentShortDesc) Then
                        lParentShortDesc = aParentInstance.GetValueByPropertyName("DSP_TITLE", False)
                    End If

                    lAuditParams.Add(VALUE, aNewValue.Value_S)
                    lAuditParams.Add(SHORT_DESC, lParentShortDesc)

                    item.SetAuditWhatDescription(item.WHAT, Session, Nothing, lAuditParams)
                    ListDbSet.AddFast(Session.Context, item)
                Case ValueListType.Sql

                    ' aNewValue is not used on this branch; only the parent's keys and aSqlValue
                    ' fill the entity.
                    Dim item As New TSqlEntity
                    MapEntityKeys(item, aParentInstance)
                    item.SQLTEXT = aSqlValue
                    item.WHAT = GetCreatedState()
                    Dim lAuditParams As New Dictionary(Of String, Object)
                    lAuditParams.Add(SHORT_DESC, aParentInstance.GetValueByPropertyName(SHORT_DESC, False))
                    item.SetAuditWhatDescription(item.WHAT, Session, Nothing, lAuditParams)

                    SqlDbSet.AddFast(Session.Context, item)
            End Select

        End Sub

        ''' <summary>
        ''' Applies a change to an existing entity. The baseline is the old DTO when one is given;
        ''' otherwise, for List types, it is mapped from the database entity. A list item whose
        ''' sequence changed is deleted and inserted again, and other changes are written in place.
        ''' An SQL entity whose text changed is replaced, otherwise it is only re-stamped.
        ''' </summary>
        Private Sub UpdateValue(ByVal aNewValue As ValueListBaseDTO, ByVal aOldValue As ValueListBaseDTO,
                                ByVal aSqlValue As String, ByVal aItemFromDb As IEntity,
                                ByVal aLookUpType As ValueListType, ByVal aParentInstance As TParentEntity)

            Dim lItemFromDb As ValueListBaseDTO = New ValueListBaseDTO
            Dim lParentShortDesc As String =
                              aParentInstance.GetValueByPropertyName(SHORT_DESC, False)

            If String.IsNullOrEmpty(lParentShortDesc) Then
                lParentShortDesc = aParentInstance.GetValueByPropertyName("DSP_TITLE", False)
            End If

            If aOldValue IsNot Nothing Then
                lItemFromDb = aOldValue
            ElseIf aLookUpType = ValueListType.List Then
                Common.CustomMapper.Map(DirectCast(aItemFromDb, TListEntity), lItemFromDb)
            End If

            Select Case aLookUpType
                Case ValueListType.List

                    ' An unchanged item returns here with no audit and no write.
                    Dim lResult As ComparisonResult = CompareObjectsUtils.GetObjectComparer().Compare(aNewValue, lItemFromDb)

                    If Not lResult.Differences.Any Then
                        Return
                    End If

                    ' lCompareRes starts as the current database state and then takes the detected
                    ' differences through SetObjectDifferenceOnly.
                    Dim lCompareRes As New ValueListBaseDTO
                    Common.CustomMapper.Map(DirectCast(aItemFromDb, TListEntity), lCompareRes)
                    lResult.SetObjectDifferenceOnly(lCompareRes)

                    ' A changed sequence replaces the row; e.g. a baseline sequence 3 and a new
                    ' sequence 5 remove the row with 3 and add one with 5 through AddValue.
                    If lCompareRes.Sequence.Value <> lItemFromDb.Sequence.Value Then
                        DirectCast(aItemFromDb, IAuditable).WHAT = What.ValueListUpdate.GetDescription()
                        Dim lAuditParams As New Dictionary(Of String, Object)
                        lAuditParams.Add(VALUE, aItemFromDb.GetValueByPropertyName(VALUE, False))
                        lAuditParams.Add(SHORT_DESC, lParentShortDesc)
                        DirectCast(aItemFromDb, IAuditable).SetAuditWhatDescription(DirectCast(aItemFromDb, IAuditable).WHAT,
                                                                                    Session, Nothing, lAuditParams)
                        ListDbSet.RemoveFast(Session.Context, CType(aItemFromDb, TListEntity))
                        AddValue(lCompareRes, String.Empty, aLookUpType, aParentInstance)

                    Else
                        ' Same sequence: the merged values are mapped onto the tracked entity and
                        ' its keys are reapplied from the parent.
                        Dim lItem As TListEntity = CType(aItemFromDb, TListEntity)
                        Common.CustomMapper.Map(lCompareRes, lItem)
                        MapEntityKeys(lItem, aParentInstance)
                        lItem.WHAT = What.ValueListUpdate.GetDescription
                        Dim lAuditParams As New Dictionary(Of String, Object)
                        ' The audit value here prefers VALUE_S and falls back to VALUE.
                        Dim lValue As String = lItem.GetValueByPropertyName("VALUE_S", False)
                        If String.IsNullOrEmpty(lValue) Then
                            lValue = lItem.GetValueByPropertyName(VALUE, False)
                        End If

                        lAuditParams.Add(VALUE, lValue)
                        lAuditParams.Add(SHORT_DESC, lParentShortDesc)
                        lItem.SetAuditWhatDescription(lItem.WHAT, Session, Nothing, lAuditParams)
                    End If

                Case ValueListType.Sql
                    Dim lItem As TSqlEntity = CType(aItemFromDb, TSqlEntity)

                    ' New SQL text: the old entity is audited and removed, and a fresh one is
                    ' created with the new text.
                    If lItem.SQLTEXT <> aSqlValue Then

                        lItem.WHAT = GetUpdatedState()
                        Dim lAuditParams As New Dictionary(Of String, Object)
                        lAuditParams.Add(SHORT_DESC, aParentInstance.GetValueByPropertyName(SHORT_DESC, False))
                        lItem.SetAuditWhatDescription(lItem.WHAT, Session, Nothing, lAuditParams)
                        SqlDbSet.RemoveFast(Session.Context, lItem)
                        AddValue(aNewValue:=Nothing, aSqlValue:=aSqlValue, aLookUpType:=aLookUpType,
                                 aParentInstance:=aParentInstance)


                    Else
                        ' Same text: the entity stays, but its keys are reapplied and it is still
                        ' audited as updated.
                        Dim lEntity As TSqlEntity = CType(aItemFromDb, TSqlEntity)
                        MapEntityKeys(lEntity, aParentInstance)
                        lEntity.WHAT = GetUpdatedState()
                        Dim lAuditParams As New Dictionary(Of String, Object)
                        lAuditParams.Add(SHORT_DESC, aParentInstance.GetValueByPropertyName(SHORT_DESC, False))
                        lEntity.SetAuditWhatDescription(lEntity.WHAT, Session, Nothing, lAuditParams)
                    End If


            End Select
        End Sub

        ''' <summary>
        ''' Writes translations from SelectedValue.LocalizedValues onto aEntity. Key 1 replaces the
        ''' main value. An existing translation is updated, or deleted when its value is Nothing. A
        ''' missing one is created unless the format marks non-localizable fixed-length text. Last,
        ''' the main value property is set, and existing translations not named keep their rows with
        ''' Value set to Nothing. E.g. existing languages 2 and 3 with pairs {1:"Red", 2:"Rot"} give
        ''' main "Red", language 2 "Rot", language 3 Nothing.
        ''' </summary>
        Private Sub UpdateSqlValueList(ByVal aEntity As IHasLanguageEntity,
                                 ByVal aValueList As IValueList, ByVal aMainValue As String,
                                 Optional ByVal aFormat As String = Nothing,
                                 Optional ByVal aInsertAudit As Boolean = False,
                                 Optional ByVal aParentShortDesc As String = Nothing)

            ' Translations in the current session language are left out, so they are neither
            ' updated nor cleared here.
            Dim lLanguageEntities As List(Of ILanguageEntityHasValue) = aEntity.LanguageView.OfType(Of ILanguageEntityHasValue) _
                                                                     .Where(Function(x) x.LanguageId <> Session.LanguageId).ToList()

            ' GetObjectType maps an Entity Framework proxy type to its entity type, which
            ' LanguageCreator needs to find the language entity type.
            Dim lEntityType As Type = Data.Entity.Core.Objects.ObjectContext.GetObjectType(aEntity.GetType())

            If aValueList.SelectedValue IsNot Nothing AndAlso aValueList.SelectedValue.LocalizedValues IsNot Nothing _
                AndAlso aValueList.SelectedValue.LocalizedValues.Count > 0 Then
                Dim lLanguageType As Type = LanguageCreator.GetLanguageType(lEntityType, aEntity).LanguageEntityType
                Dim lDbSet As DbSet = Session.Context.Set(lLanguageType)

                For Each lListValueListTranslation In aValueList.SelectedValue.LocalizedValues

                    If lListValueListTranslation.Key = 1 Then
                        aMainValue = lListValueListTranslation.Value
                    Else
                        Dim lExistingEntity As ILanguageEntityHasValue =
                            lLanguageEntities.SingleOrDefault(Function(x) x.LanguageId = lListValueListTranslation.Key)
                        If lExistingEntity IsNot Nothing Then

                            If lListValueListTranslation.Value IsNot Nothing Then

                                lExistingEntity.Value = lListValueListTranslation.Value
                                ' Removed from the list so the final loop does not clear the value
                                ' just written.
                                lLanguageEntities.Remove(lExistingEntity)

                                If aInsertAudit Then
                                    InsertAudit(lExistingEntity, What.Update.GetDescription(), aMainValue, aParentShortDesc)
                                End If
                            Else
                                ' A Nothing translation value deletes the row; the entity stays in
                                ' lLanguageEntities, so the final loop also sets its Value to
                                ' Nothing.
                                lDbSet.Remove(lExistingEntity)
                            End If

                        Else
                            ' A blank format allows creation; only a format starting with the
                            ' non-localizable fixed-length prefix blocks new translations.
                            If String.IsNullOrWhiteSpace(aFormat) OrElse
                                Not (aFormat.StartsWith(Utilities.Format.NonLocalizableFixedLengthText.GetDescription())) Then
                                Dim lEntity As ILanguageEntityHasValue = LanguageCreator.CreateLanguageEntityWithValue(
                                        aEntity, lLanguageType, lDbSet, lListValueListTranslation.Value,
                                        lListValueListTranslation.Key)

                                aEntity.AttachLanguageEntity(lEntity)
                                If aInsertAudit Then
                                    InsertAudit(lEntity, What.Insert.GetDescription(), aMainValue, aParentShortDesc)
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            ' Runs after the loop, so a key-1 pair has already replaced aMainValue before it is
            ' stored.
            LanguageCreator.GetDefaultLanguageProperty(
                lEntityType, GeneralMainValuePropertyName, LookUpMainValuePropertyName) _
                    .SetValue(aEntity, aMainValue)

            ' Translations not named in LocalizedValues are blanked, not deleted.
            For Each lItem In lLanguageEntities
                lItem.Value = Nothing
            Next

        End Sub

        ''' <summary>
        ''' Stamps a language entity with WHAT and audit parameters; entities that are Nothing or
        ''' not IAuditable are skipped without error.
        ''' </summary>
        Private Sub InsertAudit(ByRef item As ILanguageEntityHasValue, ByVal aWhat As String, ByVal aMainValue As String,
                                ByVal aParentShortDesc As String)
            If item Is Nothing Then
                Return
            End If
            Dim lEntity As IAuditable = TryCast(item, IAuditable)

            If lEntity Is Nothing Then
                Return
            End If

            lEntity.WHAT = aWhat

            Dim lAuditParams As New Dictionary(Of String, Object)
            lAuditParams.Add(VALUE, aMainValue)
            lAuditParams.Add(SHORT_DESC, aParentShortDesc)
            lEntity.SetAuditWhatDescription(lEntity.WHAT, Session, Nothing, lAuditParams)
        End Sub

        ''' <summary>
        ''' Removes every language row in aEntity.LanguageView from the DbSet of its language entity
        ''' type.
        ''' </summary>
        Private Sub RemoveTranslations(ByVal aEntity As IHasLanguageEntity)

            Dim lEntityType As Type = Data.Entity.Core.Objects.ObjectContext.GetObjectType(aEntity.GetType())
            Dim lLanguageType As Type = LanguageCreator.GetLanguageType(lEntityType, aEntity).LanguageEntityType
            Dim lDbSet As DbSet = Session.Context.Set(lLanguageType)

            For Each lTranslation In aEntity.LanguageView
                lDbSet.Remove(lTranslation)
            Next
        End Sub

#End Region

#Region "Protected Functions"

        ''' <summary>
        ''' For List types, queries the database for the parent's fixed list entities and removes
        ''' all their translations; Sql types are left unchanged.
        ''' </summary>
        Private Sub RemoveValueListTranslations(aParentInstance As TParentEntity, aLookUpType As ValueListType)
            If aLookUpType = ValueListType.List Then
                Dim lListOfEntitiesToRemove As List(Of TListEntity) = ListDbSet.Where(GetFixedValueListExpression(aParentInstance)).ToList()
                For Each lItemTodelete In lListOfEntitiesToRemove
                    RemoveTranslations(lItemTodelete)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Works like UpdateLocalizableLookUpValues but for a fixed list item chosen by the
        ''' selected sequence. The translations and, outside language 1, the key-1 default text are
        ''' set onto the selected value itself before UpdateSqlValueList writes them.
        ''' </summary>
        Private Sub UpdateFixedValueList(ByVal aEntity As IHasLocalizableValue, ByVal aParentEntity As TParentEntity,
                                   ByVal aValueList As IValueList, ByVal aAllLang As Boolean)


            Dim lTranslatedLookupList As List(Of ILanguageEntityHasValue) =
                GetFixedValueListTranslations(aParentEntity, aValueList.SelectedValue.Sequence.Value, aAllLang)

            Dim lTranslatedLookupConverted As List(Of CustomKeyValuePair(Of Integer, String)) =
                New List(Of CustomKeyValuePair(Of Integer, String))(lTranslatedLookupList.Select(
                        Function(x) New CustomKeyValuePair(Of Integer, String)(Decimal.ToInt32(x.LanguageId), x.Value)))

            If Session.LanguageId <> 1 Then
                lTranslatedLookupConverted.Add(
                    New CustomKeyValuePair(Of Integer, String)(1,
                                          GetFixedValueListDefaultValue(aParentEntity, aValueList.SelectedValue.Sequence.Value)))
            End If

            aValueList.SelectedValue.LocalizedValues = lTranslatedLookupConverted

            UpdateSqlValueList(aEntity, aValueList, aEntity.VALUE)
        End Sub

        ''' <summary>
        ''' Runs the parent's SQL and converts each row into a DTO. Rows count as localizable only
        ''' when the format starts with "c" in either case, and the list is flagged multi-language
        ''' only when the query also returns several columns. The reader helper is disposed when the
        ''' list has been built.
        ''' </summary>
        Private Function FillInLocalizedValueList(ByVal aQuery As String, ByVal aFormat As String, ByVal aContext As IHasInfocardsAndAttributes
                                                  ) As ValueList(Of ValueListBaseDTO)

            Dim lIsLocalizable As Boolean = Not (String.IsNullOrWhiteSpace(aFormat)) AndAlso Char.ToLower(aFormat(0)).Equals("c"c)

            Using lReader = New SqlQueryReaderHelper(Session, aQuery, SqlMethods, aContext)

                Dim lResult =
                    lReader.GetQueryResult(Of ValueList(Of ValueListBaseDTO), ValueListBaseDTO)(
                              GetLocalizedValueListSelector(
                                  lReader, lIsLocalizable), lIsLocalizable, Nothing)
                lResult.IsMultiLang = lIsLocalizable AndAlso lReader.IsMultiColumn

                Return lResult
            End Using
        End Function

#End Region

#Region "Friend Functions"

        ''' <summary>
        ''' Converts one data reader row. A row that is not localizable, or from a single-column
        ''' query, yields only the first column as an invariant-culture string. A multi-column row
        ''' takes the current language's text, falling back to the default language, and then
        ''' collects the non-null texts of the other columns as language-id pairs. Nothing is
        ''' returned when no usable text exists.
        ''' </summary>
        Friend Shared Function LocalizaedSqlSelector(ByVal aQueryHelper As IQueryMethod, ByVal x As IDataReader,
                                                        ByVal aIsLocalizable As Boolean) _
                                                        As ValueListBaseDTO

            If Not aIsLocalizable OrElse Not aQueryHelper.IsMultiColumn Then
                Dim lValue As String = Convert.ToString(x.GetValue(0), CultureInfo.InvariantCulture)
                Return New ValueListBaseDTO() With {.Value_S = lValue}
            End If

            ' A negative QueryHasRequiredLang yields Nothing for every row of a multi-column
            ' localizable query.
            If aQueryHelper.QueryHasRequiredLang < 0 Then
                Return Nothing
            End If

            ' CurrentRow from the helper becomes the Sequence, so rows are numbered by the reader
            ' rather than by the database.
            Dim lEntity As New ValueListBaseDTO() With {.Sequence = aQueryHelper.CurrentRow}
            Dim lValueS As Object = x.GetValue(aQueryHelper.GetLanguageIndex(aQueryHelper.CurrentLanguage))
            Dim lColumnStartIndex As Integer = 1

            ' A null current-language text falls back to the default-language column, and the
            ' collection loop below then starts at index 2 instead of 1.
            If Object.Equals(DBNull.Value, lValueS) Then
                If Not aQueryHelper.CanGetDefaultValue() Then
                    Return Nothing
                End If

                lValueS = x.GetValue(aQueryHelper.GetLanguageIndex(aQueryHelper.DefaultLanguage))

                If Object.Equals(DBNull.Value, lValueS) Then
                    Return Nothing
                End If
                lColumnStartIndex = 2
            End If

            lEntity.Value_S = lValueS.ToString()

            ' Capacity set to the column count, the largest number of translations one row can
            ' give.
            Dim lLocalizeTexts As New List(Of CustomKeyValuePair(Of Integer, String))(aQueryHelper.Columns(0).Length)

            ' E.g. with four columns, a null current value and a default "Blue": Value_S is "Blue"
            ' and indexes 2 and 3 are read for translations.
            For i As Integer = lColumnStartIndex To aQueryHelper.Columns(0).Length - 1
                lValueS = x.GetValue(aQueryHelper.GetLanguageIndex(i))

                If Not Object.Equals(DBNull.Value, lValueS) Then
                    lLocalizeTexts.Add(New CustomKeyValuePair(Of Integer, String)(
                                       aQueryHelper.GetLanguageId(i), lValueS.ToString()))
                End If
            Next

            ' LocalizedValues stays Nothing when no translation column had a value.
            If lLocalizeTexts.Count > 0 Then
                lEntity.LocalizedValues = lLocalizeTexts
            End If

            Return lEntity
        End Function

        ''' <summary>
        ''' Returns False the first time a parent's identification is seen and records it in aList,
        ''' and True on later calls; e.g. id 42 first gives False and adds 42, then gives True.
        ''' Matching uses Double equality.
        ''' </summary>
        Protected Function WasQueried(ByVal aParent As TParentEntity, ByVal aList As List(Of Double)) As Boolean
            Dim lID As Double = GetIdentification(aParent)
            Dim lIndex As Integer = aList.IndexOf(lID)
            Dim lResult As Boolean

            If lIndex.Equals(-1) Then
                aList.Add(lID)
                lResult = False
            Else
                lResult = True
            End If

            Return lResult
        End Function

#End Region

#Region "Private Functions"

        ''' <summary>
        ''' Builds the fixed list of a parent as DTOs, from tracked entities when there are any. The
        ''' database is queried when aForceRefresh is set, or when nothing is tracked and the parent
        ''' has not been queried before. Translations are attached only on request, and the
        ''' multi-language flag comes from the parent.
        ''' </summary>
        Private Function GetFixedValueList(ByVal aParentInstance As TParentEntity, ByVal aIncludeTranslations As Boolean,
                                           ByVal aForceRefresh As Boolean) As ValueList(Of ValueListBaseDTO)

            Dim lValueListFromDb = ListDbSet.Local.Where(GetFixedValueListFunc(aParentInstance)).ToList()

            ' WasQueried keeps a parent with no entries from reaching the database more than once
            ' per instance unless a refresh is forced.
            If aForceRefresh OrElse (lValueListFromDb.Count = 0 AndAlso Not WasQueried(aParentInstance, mQueriedValueList)) Then
                lValueListFromDb = ListDbSet.Where(GetFixedValueListExpression(aParentInstance)).ToList()
            End If

            Dim lTranslatedValueList As Dictionary(Of Integer,
                                                     List(Of CustomKeyValuePair(Of Integer, String))) = Nothing

            If aIncludeTranslations Then
                ' Translations for the whole list are fetched once here and filtered per item in
                ' the loop, not queried for each item.
                lTranslatedValueList = GetAllFixedValueListTranslations(aParentInstance)
            End If

            Dim lResult As New ValueList(Of ValueListBaseDTO)

            For Each lItemFromDatabase In lValueListFromDb
                Dim lTmpItem = New ValueListBaseDTO
                Common.CustomMapper.Map(lItemFromDatabase, lTmpItem)

                If aIncludeTranslations Then
                    lTmpItem.LocalizedValues = GetFilteredFixedValueListTranslations(
                        lItemFromDatabase, lTranslatedValueList)
                End If

                lResult.Add(lTmpItem)

            Next

            lResult.IsMultiLang = IsFixedValueListLocalizable(aParentInstance)
            Return lResult

        End Function

#End Region

    End Class
End Namespace
