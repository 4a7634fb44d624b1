Imports RnD.BusinessLayer.EF.Common
Imports Ninject
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports System.Reflection
Imports RnD.Common.Attributes
Imports KellermanSoftware.CompareNetObjects
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports RnD.Common.History
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.ExtensionMethods

Namespace Attribute

    Partial Public MustInherit Class AttributeBase(Of TAttributeEntityType As {Class, IAuditable, IHasLocalizableValue, IHasAttributeEntity(Of RndvAu), New}, TEntity As RnD.Common.IEntity)
        Inherits BusinessObject

#Region "Constructor"

        Public Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
            ' The set is taken once from the session's context. Removals go through it, so tracked
            ' entities must belong to that same context.
            AttributeDbSet = aSession.Context.Set(Of TAttributeEntityType)()
        End Sub

#End Region

#Region "Methods"

        Friend Function Update(ByVal aNewAttributes As List(Of BusinessLayer.Interfaces.Model.AttributeDTO), ByVal aOldAttributes As List(Of BusinessLayer.Interfaces.Model.AttributeDTO), ByVal aParentInstance As TEntity) As Boolean
            Dim result As Boolean = True

            ' Only when the new and old lists differ is the list validated and saved; False tells
            ' the caller nothing changed and nothing was staged.
            If CompareObjectsUtils.GetObjectComparer().Compare(aNewAttributes, aOldAttributes).Differences.Any() Then

                ' Validation runs before Save, so a duplicated single-valued attribute throws
                ' before any entity change is made.
                CheckSingleAttributes(aNewAttributes)
                Save(aNewAttributes, aOldAttributes, aParentInstance)

            Else
                result = False
            End If

            Return result
        End Function

        Friend Sub CheckSingleAttributes(ByVal aAttributes As List(Of BusinessLayer.Interfaces.Model.AttributeDTO))
            For Each item As BusinessLayer.Interfaces.Model.AttributeDTO In aAttributes

                If item.IsSingleValued = 1 Then
                    ' The count includes the item itself, so more than one match means the same ID
                    ' appears again. ID must have a value or .Value throws.
                    Dim lFound = aAttributes.Where(Function(x) x.ID.Value = item.ID.Value)
                    If lFound IsNot Nothing AndAlso lFound.Count > 1 Then
                        Throw New RnD.Common.Exceptions.BusinessException(GetTranslatedException("ValidationFailed"))
                    End If
                End If

            Next
        End Sub


        Friend Sub FillValueList(ByVal aAttributes As IEnumerable(Of BusinessLayer.Interfaces.Model.AttributeDTO))
            For Each lCurrentAttribute As BusinessLayer.Interfaces.Model.AttributeDTO In aAttributes

                ' The definition row is read at the version the attribute carries, resolved
                ' through GetCorrectVersion, so Version must have a value.
                Dim lFromDb = Session.Context.RndvAu.FindFast(Session.Context, lCurrentAttribute.ID, _
                                AttributeValueList.GetCorrectVersion(Of RndvAu)(lCurrentAttribute.ID.Value, lCurrentAttribute.ObjectVersion.Value))
                lCurrentAttribute.ValueListType = lFromDb.VALUE_LIST_TP

                Dim lValueList = AttributeValueList.FillValueList(lFromDb, lCurrentAttribute.ValueListType, Nothing, lFromDb.FORMAT, False, False)
                lCurrentAttribute.ValueList = New BusinessLayer.Interfaces.Model.ValueList(Of BusinessLayer.Interfaces.Model.ValueListBaseDTO)
                ' Only SqlView lists keep a SQL statement; every other list type has SqlValue
                ' reset to Nothing.
                lCurrentAttribute.SqlValue = If(lCurrentAttribute.ValueListType = RnD.Common.Enums.ValueListType.Sql, AttributeValueList.GetSqlStatement(lFromDb), Nothing)
                lCurrentAttribute.AllowsNewValues = lFromDb.NEW_VAL_ALLOWED
                ' With no stored value the list is not searched and nothing is selected.
                lCurrentAttribute.ValueList.SelectedValue = If(lCurrentAttribute.Value Is Nothing, Nothing, GetSelectedValue(lCurrentAttribute, lValueList))
                lCurrentAttribute.ValueList.IsMultiLang = lValueList.IsMultiLang

            Next
        End Sub


        Friend Function GetAssociatedAttributeEntity(ByVal lAttribute As RndvAu, ByVal lAssociation As IAttributeEntity) As BusinessLayer.Interfaces.Model.AttributeDTO
            Dim lAssociationAttributeDTO As New BusinessLayer.Interfaces.Model.AttributeDTO
            If lAttribute Is Nothing Then
                CustomMapper.Map(lAssociation, lAssociationAttributeDTO)
                ' With no definition passed in, the highest VERSION of the association's AU is
                ' used. If none exists, an InconsistencyException is thrown.
                Dim lAttribute2 As RndvAu = Session.Context.RndvAu.Where(Function(x) x.AU = lAssociation.AU).OrderByDescending(Function(y) y.VERSION).FirstOrDefault
                If lAttribute2 Is Nothing Then
                    Throw New Exceptions.InconsistencyException(String.Format(Me.GetTranslatedException("AttributeNotFound")))
                End If
                lAssociationAttributeDTO.ShortDescription = lAttribute2.SHORT_DESC
                lAssociationAttributeDTO.Description = lAttribute2.DESCRIPTION
                lAssociationAttributeDTO.OriginalValue = lAttribute2.DEFAULT_VALUE
                lAssociationAttributeDTO.Format = lAttribute2.FORMAT
            Else
                CustomMapper.Map(lAttribute, lAssociationAttributeDTO)
            End If
            ' Sequence and Value always come from the association, overriding whatever the mapping
            ' copied.
            lAssociationAttributeDTO.Sequence = lAssociation.AUSEQ
            lAssociationAttributeDTO.Value = lAssociation.VALUE
            Return lAssociationAttributeDTO
        End Function

        ' Because OriginalValue = Raw Value as TEXT, that normally will not be
        ' formated, delegate here the task of formating because the value is processed
        ' and  the output of this method is used in UI
        Friend Function FormatAttributeValues(ByVal aAttributes As List(Of BusinessLayer.Interfaces.Model.AttributeDTO)) As List(Of BusinessLayer.Interfaces.Model.AttributeDTO)
            Dim lFormatedOutput As New List(Of BusinessLayer.Interfaces.Model.AttributeDTO)

            For Each lAtt As BusinessLayer.Interfaces.Model.AttributeDTO In aAttributes
                lAtt = FormatAttributeValueIfPossible(lAtt)
                lFormatedOutput.Add(lAtt)
            Next

            Return lFormatedOutput
        End Function

        ''' <summary>
        ''' This mutates the DTO passed in and returns the same instance. The list built by
        ''' FormatAttributeValues therefore holds the caller's objects.
        ''' </summary>
        Friend Function FormatAttributeValueIfPossible(ByVal aAttribute As BusinessLayer.Interfaces.Model.AttributeDTO) As BusinessLayer.Interfaces.Model.AttributeDTO
            ' A positive Version reads the format of that exact version. Version Nothing falls
            ' back to the active row taken last. A Version of zero or less leaves Format empty, so
            ' the value is not formatted.
            If String.IsNullOrEmpty(aAttribute.Format) Then
                If aAttribute.ObjectVersion IsNot Nothing Then
                    If aAttribute.ObjectVersion > 0 Then
                        aAttribute.Format = Session.Context.RndvAu.Where(Function(au) au.AU = aAttribute.ID AndAlso au.VERSION = aAttribute.ObjectVersion).ToList.FirstOrDefault.FORMAT
                    End If
                Else
                    aAttribute.Format = Session.Context.RndvAu.Where(Function(au) au.AU = aAttribute.ID AndAlso au.ACTIVE = NullableBool.True).ToList.Select(Function(au) au.FORMAT).LastOrDefault
                End If
            End If

            ' Do not format the "total values", because they are Summable and Percentable
            ' In this case the format property is setted just to be dysplayed in UI (number of decimals) 
            ' but the represenation in DB is allways "en-US" standard
            If aAttribute.ValueListType <> RnD.Common.Enums.ValueListType.Sum AndAlso aAttribute.ValueListType <> RnD.Common.Enums.ValueListType.Percent Then
                ' OriginalValue keeps the raw, unformatted value. Sum and Percent attributes keep
                ' the OriginalValue they already had.
                aAttribute.OriginalValue = aAttribute.Value
            End If

            If Not String.IsNullOrEmpty(aAttribute.Format) AndAlso aAttribute.Value IsNot Nothing Then
                ' If is not A Currency Value or an NOT Localized Value or an Null Value or not a Date
                If Not aAttribute.Format.StartsWith("C") AndAlso Not aAttribute.Format.StartsWith("NLC") AndAlso IsNumeric(aAttribute.Value) Then
                    ' Also if is not a Date should not be formated like a krauting number
                    If Not aAttribute.Format.StartsWith("L") Then
                        ' The stored value is parsed with the fixed application culture, not the
                        ' current UI culture.
                        Dim lValue As Decimal = Convert.ToDecimal(aAttribute.Value, BusinessLayer.EF.Constants.CustomConstants.Culture)
                        aAttribute.Value = ValueFormatter.FormatResult(lValue, "", aAttribute.Format).StringValue
                    Else
                        ' For "L" formats a numeric value stays as it is and OriginalValue is
                        ' cleared.
                        aAttribute.OriginalValue = Nothing
                    End If

                Else
                    aAttribute.Value = ValueFormatter.FormatResult(Nothing, aAttribute.Value, aAttribute.Format).StringValue
                End If
            End If

            Return aAttribute
        End Function

#End Region

#Region "Helpers Participants"

        Protected Function GetAttributeEntity(ByVal aParentInstance As TEntity, ByVal aAttributeDto As BusinessLayer.Interfaces.Model.AttributeDTO) As TAttributeEntityType
            ' The key order must match the entity key: parent primary ids, then attribute ID, then
            ' Sequence, both as Decimal. A missing Sequence becomes 0.
            Dim lKeyValues As New List(Of Object)
            lKeyValues.AddRange(aParentInstance.GetPrimaryIds())
            lKeyValues.Add(aAttributeDto.ID.Value)
            lKeyValues.Add(aAttributeDto.Sequence.GetValueOrDefault())

            Dim result As TAttributeEntityType

            result = Session.Context.Set(Of TAttributeEntityType)().FindFast(Session.Context, lKeyValues.ToArray)

            ' Trat special cases for specializsation where the relationship is one a one list with a complex entity that has the ParentEntity
            ' specified as RndvSpIi. In those cases parentEntity is set to RndvSpIiComp BUT we need to set it also to RndvSpIi in case
            ' of changes for specilization related tables is zero of field values or Comments linked directly to the entity RndvSpIiCompAu
            ' and not to one of its child ( AIIEs ). These comments should not appear in the compare report because they semnle up as 
            ' Delete-Add operations, probably becausae of byname comparing query. By setting the ParnetKey to RndvSpIi for  AIIEs.
            ' the generated data in parent key doesn;t get out from the AIIEs and so is consistent with what we are expecting
            If TypeOf aParentInstance Is IComplexAuditableEntity Then
                ' A complex auditable parent must be an RndvSpIiComp, and a found attribute entity
                ' an RndvSpIiCompAu, or these casts throw.
                Dim lComplexEntity As RndvSpIiComp = CType(CType(aParentInstance, IAuditable), RndvSpIiComp)
                If lComplexEntity IsNot Nothing AndAlso result IsNot Nothing Then
                    CType(CObj(result), RndvSpIiCompAu).ParentEntity = lComplexEntity.RndvSpIi
                End If
            End If
            Return result

        End Function

        ''' <summary>
        ''' Soft delete attibute
        ''' </summary>
        ''' <param name="aAttributeDto"></param>
        ''' <remarks></remarks>
        Protected Sub RemoveAttribute(ByVal aAttributeDto As BusinessLayer.Interfaces.Model.AttributeDTO)
            ' The DTO is mapped only to obtain the primary key values used by Find, which returns
            ' the tracked entity.
            Dim lAttributeEntity As New TAttributeEntityType
            CustomMapper.Map(aAttributeDto, lAttributeEntity)

            ' Retrieve the item from DB in order to be attached to the context in suitable state for delete
            lAttributeEntity = AttributeDbSet.Find(lAttributeEntity.GetPrimaryIds())
            If lAttributeEntity Is Nothing Then Return
            ' WHAT and the audit description are set before Remove, so the removed entity carries
            ' them into the audit record.
            Dim lAttributeAuditDetails As AttributeAuditDetails = GetDeletedState(lAttributeEntity)
            lAttributeEntity.WHAT = lAttributeAuditDetails.What
            ' For audit details save short desc
            If IsNothing(lAttributeAuditDetails.Values) Then
                Dim tempDictionary As New Dictionary(Of String, Object)
                lAttributeAuditDetails.Values = tempDictionary
            End If
            ' Dictionary.Add throws if GetDeletedState already supplied an "AU_SHORT_DESC" entry.
            lAttributeAuditDetails.Values.Add("AU_SHORT_DESC", aAttributeDto.ShortDescription)
            lAttributeEntity.SetAuditWhatDescription(lAttributeEntity.WHAT, Session, Nothing, lAttributeAuditDetails.Values)
            ' Soft delete
            If lAttributeEntity IsNot Nothing Then AttributeDbSet.Remove(lAttributeEntity)
        End Sub

        ''' <summary>
        ''' Soft delete attibute
        ''' </summary>
        ''' <param name="aAttributeDto"></param>
        ''' <remarks></remarks>
        Protected Sub RemoveAttribute(ByVal aAttributeDto As BusinessLayer.Interfaces.Model.AttributeDTO, ByVal aEntity As TAttributeEntityType)

            ' Same steps as the other overload, for an entity the caller has already loaded.
            Dim lAttributeAuditDetails As AttributeAuditDetails = GetDeletedState(aEntity)
            aEntity.WHAT = lAttributeAuditDetails.What
            ' For audit details save short desc
            If IsNothing(lAttributeAuditDetails.Values) Then
                Dim tempDictionary As New Dictionary(Of String, Object)
                lAttributeAuditDetails.Values = tempDictionary
            End If
            lAttributeAuditDetails.Values.Add("AU_SHORT_DESC", aAttributeDto.ShortDescription)
            aEntity.SetAuditWhatDescription(aEntity.WHAT, Session, Nothing, lAttributeAuditDetails.Values)
            ' Soft delete
            If aEntity IsNot Nothing Then AttributeDbSet.Remove(aEntity)
        End Sub

        Private Shared Function GetSelectedValue(ByVal aAttribute As BusinessLayer.Interfaces.Model.AttributeDTO, ByVal aValueList As BusinessLayer.Interfaces.Model.ValueList(Of BusinessLayer.Interfaces.Model.ValueListBaseDTO)) As RnD.Common.Model.IValueListItem
            Dim lResult As Double
            ' Parsing uses NumberStyles.Any with the application culture. For example, Value "10"
            ' matches an item whose Value_S is "10.0" through Value_F = 10.
            Dim lIsNumeric As Boolean = Double.TryParse(aAttribute.Value, System.Globalization.NumberStyles.Any, BusinessLayer.EF.Constants.CustomConstants.Culture, lResult)
            For Each VL In aValueList
                ' An exact string match wins at once. Otherwise only numeric values compare
                ' against Value_F. A null Value_F never matches, and the first match is returned.
                If aAttribute.Value <> VL.Value_S Then
                    If Not lIsNumeric Then Continue For
                    If Not (lResult = VL.Value_F).GetValueOrDefault() Then Continue For
                End If
                Return VL
            Next
            Return Nothing
        End Function

        Private Function AddOrUpdate(ByVal aNewAttributeDTO As BusinessLayer.Interfaces.Model.AttributeDTO, ByVal aOldAttributeDto As BusinessLayer.Interfaces.Model.AttributeDTO, ByVal aItemFromDb As TAttributeEntityType, ByVal aOperationalEntity As TEntity) As Boolean
            ' Without a database row the attribute is added; otherwise it is updated against the
            ' old DTO.
            If aItemFromDb Is Nothing Then
                Return AddAttribute(aNewAttributeDTO, aOperationalEntity)
            Else
                Return UpdateAttribute(aNewAttributeDTO, aOldAttributeDto, aItemFromDb, aOperationalEntity)
            End If
        End Function


        Private Sub MapEntityKeys(ByRef aAttributeEntityType As TAttributeEntityType, ByVal aOperationalEntity As TEntity)
            'Copy the primary key property values.
            For Each lPK As RnD.Common.Model.PrimaryKey In aOperationalEntity.GetPrimaryKey()
                ' The attribute entity needs a public property named exactly like each parent key;
                ' otherwise GetProperty returns Nothing and SetValue throws.
                aAttributeEntityType.GetType().GetProperty(lPK.Name).SetValue(aAttributeEntityType, lPK.Value)
            Next
        End Sub

        ''' <summary>
        ''' Create an Expression that will be evaluated by Query
        ''' </summary>
        ''' <param name="aId">The Id that the query is happening on</param>
        ''' <returns>A expression for querying</returns>
        ''' <remarks></remarks>
        Private Function AttributeQuery(ByVal aId As AttributeHelper) As Expression(Of Func(Of RndvAu, Boolean))
            ' This matches one exact version only, unlike the newest-version lookup in
            ' GetAssociatedAttributeEntity.
            Return Function(x) x.AU = aId.AttributeId AndAlso x.VERSION = aId.AttributeVersion
        End Function

#End Region

#Region "Props"

        ''' <summary>
        ''' The helpers below are created on first access and reused for the life of this object,
        ''' all sharing the same Session.
        ''' </summary>
        Private mAttributes As Attributes
        Friend ReadOnly Property Attributes As Attributes
            Get
                If mAttributes Is Nothing Then
                    mAttributes = New Attributes(Session)
                End If
                Return mAttributes
            End Get
        End Property

        Private mLanguageCreator As RnD.Model.EF.DataLocalization.LanguageCreator
        Friend ReadOnly Property LanguageCreator() As RnD.Model.EF.DataLocalization.LanguageCreator
            Get
                If mLanguageCreator Is Nothing Then
                    mLanguageCreator = New RnD.Model.EF.DataLocalization.LanguageCreator(Session.Context)
                End If
                Return mLanguageCreator
            End Get
        End Property

        Private Property AttributeDbSet As DbSet(Of TAttributeEntityType) = Nothing

        Private mAttributeValueList As AttributeValueList
        Private ReadOnly Property AttributeValueList As AttributeValueList
            Get
                If mAttributeValueList Is Nothing Then
                    mAttributeValueList = New AttributeValueList(Session)
                End If
                Return mAttributeValueList
            End Get
        End Property

        Private mObjectVersion As ObjectVersionValidator
        Private ReadOnly Property ObjectVersion As ObjectVersionValidator
            Get
                If mObjectVersion Is Nothing Then
                    mObjectVersion = New ObjectVersionValidator(Session)
                End If
                Return mObjectVersion
            End Get
        End Property

#End Region


    End Class

End Namespace
