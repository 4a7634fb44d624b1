' Translates attribute metadata for PPSG grid cells. It works out which attribute (AU) and which
' version a cell belongs to, then derives the cell's format and, for selectable attributes, its
' value list and selected option. The attribute id comes from a PPSGAttributeStub or from the
' layout column's field name. The version comes from the stub, or from the specification or
' request link rows chosen by the cell type given to the constructor. GetFormatForAttributes and
' GetCellValueListUpdated are the entry points. The column-based path reaches the private version
' lookups, which search tracked entities before querying the database, while value lists and
' language handling use lazily created helpers bound to the session.
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Model.EF
Imports RnD.Model.EF.DataLocalization
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.BusinessLayer.EF.DataLocalization
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Utilities
Imports System.Reflection
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.Common.Interfaces
Imports PostSharp.Aspects
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.DataLocalization

Namespace Base
Partial Public Class AttributeTranslatorPPSG
    Inherits BusinessObject

    ''' <summary>
    ''' Created on first use by the AttributeValueList property, so it is read through that property
    ''' rather than directly.
    ''' </summary>
    Private mAttributeValueList As RnD.BusinessLayer.EF.Attribute.AttributeValueList
    Private mLanguageCreator As RnD.Model.EF.DataLocalization.LanguageCreator
    ''' <summary>
    ''' Fixed at construction; it decides whether version lookups read specification or request link
    ''' rows, and any other value makes those lookups throw.
    ''' </summary>
    Private ReadOnly mCellType As PPSGCellType

    Private ReadOnly Property AttributeValueList As RnD.BusinessLayer.EF.Attribute.AttributeValueList
        Get
            If mAttributeValueList Is Nothing Then
                mAttributeValueList = New RnD.BusinessLayer.EF.Attribute.AttributeValueList(Session)
            End If
            Return mAttributeValueList
        End Get
    End Property

    ''' <summary>
    ''' Built lazily over the session context; the same instance backs both the localization
    ''' delegate and the language check.
    ''' </summary>
    Friend ReadOnly Property LanguageCreator As RnD.Model.EF.DataLocalization.LanguageCreator
        Get
            If mLanguageCreator Is Nothing Then
                mLanguageCreator = New RnD.Model.EF.DataLocalization.LanguageCreator(Session.Context)
            End If
            Return mLanguageCreator
        End Get
    End Property


    Public Sub New(aSession As ISession(Of RnDConnection), aCellType As PPSGCellType)
        MyBase.New(aSession)
        mCellType = aCellType
    End Sub

    ''' <summary>
    ''' The delegate is bound to this object's LanguageCreator, creating it if needed, so invoking
    ''' it updates the same creator that IsOtherLanguageThanDefault reads.
    ''' </summary>
    Public Function GetReferenceForLocalizationDelegate() As AddLanguageInstance
        Return AddressOf LanguageCreator.UpdateLanguageInstance
    End Function

    ''' <summary>
    ''' A format on the stub wins; otherwise only attribute columns are resolved through the
    ''' attribute record, and any other column yields Nothing. For example, a stub with FORMAT set
    ''' returns that format even when the column is an attribute field.
    ''' </summary>
    Public Function GetFormatForAttributes(aColumn As PPSGLayoutColumnDTO, aPpsgAttributeStub As PPSGAttributeStub, aCell As IPPSGCellEntityWithAttributes) As String
        Dim lFormat As String = Nothing
        If Not aPpsgAttributeStub Is Nothing AndAlso Not aPpsgAttributeStub.FORMAT Is Nothing Then
            lFormat = aPpsgAttributeStub.FORMAT
        Else
            If aColumn.IsAttributeField() Then
                lFormat = GetFormatAu(aColumn, aCell)
            End If
        End If
        Return lFormat
    End Function

    Public Function GetFormatAu(aColumn As PPSGLayoutColumnDTO, aCell As IPPSGCellEntityWithAttributes) As String
        ' Throws InconsistencyException, via the lookups, when the link row or the attribute
        ' version is missing.
        Return GetCorrespondingRndvAu(aColumn, aCell).FORMAT
    End Function

    ''' <summary>
    ''' Gets a AttributeDTO based on data from aPpsgAttributeStub. If aPpsgAttributeStub is not provided than based on the AttributeDTO can be retrieved by using aColumn and aCell info
    ''' </summary>
    Public Function GetCellValueListUpdated(aColumn As PPSGLayoutColumnDTO, aCell As IPPSGCellEntityWithAttributes, Optional aPpsgAttributeStub As PPSGAttributeStub = Nothing) As IPPSGCellEntityWithAttributes

        Dim lVersion As Decimal
        Dim lAuId As Decimal
        Dim lAttributeFullDto As New AttributeDTO

        If Not aPpsgAttributeStub Is Nothing Then
            'New logic: when there is not specified any version, the default version has to be chosen
            lVersion = If(aPpsgAttributeStub.AU_VERSION = -1,
                VersionValidator.TryGetActiveOrDefaultVersion(Of RndvAu)(aPpsgAttributeStub.AU, -1, True).Version,
                aPpsgAttributeStub.AU_VERSION)
            lAuId = aPpsgAttributeStub.AU
        Else
            ' Without a stub, the attribute id is the column's field name parsed as a number, and
            ' the version comes from the cell's specification or request link; a non-numeric field
            ' name makes Decimal.Parse throw.
            lVersion = GetVersionForRndvAuBasedOnColumn(aColumn, aCell)
            lAuId = Decimal.Parse(aColumn.GetFieldNameFromLayout())
        End If

        ' Both id and version must match, and this query goes to the database rather than the
        ' local cache.
        Dim lAttribute As RndvAu = Session.Context.RndvAu.Where(Function(x) x.AU = lAuId AndAlso x.VERSION = lVersion).FirstOrDefault()

        If lAttribute Is Nothing Then
            Throw New InconsistencyException(String.Format(GetTranslatedException("AttributeNotFoundVersionAndID"), lAuId, lVersion))
        End If

        'Extra implementation : fill internal info for InternalFormat for Cells (only for Cells)
        aCell.InternalFormat = lAttribute.FORMAT

        ' Selection checks and the selected option work on this DTO copy, while the entity itself
        ' is passed on to FillValueList and UpdateLocalizableValues.
        RnD.BusinessLayer.EF.Common.CustomMapper.Map(lAttribute, lAttributeFullDto)

        If HasSelectionEnabled(lAttributeFullDto) Then
            lAttributeFullDto.ValueList = AttributeValueList.FillValueList(lAttribute, lAttributeFullDto.ValueListType, Nothing, Nothing, False, True)

            ' Matching uses the cell's current VALUE_S; if no option matches, SelectedValue
            ' becomes Nothing.
            Dim lSelectedOption As ValueListBaseDTO = GetSelectedOption(aCell, lAttributeFullDto)
            lAttributeFullDto.ValueList.SelectedValue = lSelectedOption

            ' The same cell, viewed as IHasLocalizableValue, is handed to UpdateLocalizableValues
            ' together with the filled list.
            Dim lLocalizable As IHasLocalizableValue = aCell

            AttributeValueList.UpdateLocalizableValues(lLocalizable, lAttribute, lAttributeFullDto.ValueList, lAttributeFullDto.ValueListType, False)
        End If

        ' The caller's cell instance is returned after being changed in place: InternalFormat is
        ' always set, and localized values only when selection is enabled.
        Return aCell
    End Function

    ''' <summary>
    ''' Copy the value of the source value (which in case of no language selected has to be the Column.InputedValue) to the Localized value;
    ''' Does nothing if the current language used in Real Data (if any language is set to be used in belmebex) is the default one.
    ''' </summary>
    Public Sub SetValueMainForOtherLangThanDefault(aTargetCell As IPPSGCellEntity, aSourceValue As String)
        ' The value is written by reflection into a non-public instance field of this name.
        ' GetField with these flags does not return private fields declared on base types, so the
        ' field must sit on the cell's runtime type; if it is absent, nothing happens.
        Dim lFieldName As String = "_VALUE_S_MAIN"
        If IsOtherLanguageThanDefault() Then
            Dim lFieldset As FieldInfo = aTargetCell.GetType().GetField(lFieldName, BindingFlags.Instance Or BindingFlags.NonPublic)
            If Not lFieldset Is Nothing Then
                lFieldset.SetValue(aTargetCell, aSourceValue)
            End If
        End If
    End Sub


    Private Function GetVersionForRndvAuBasedOnColumn(aColumn As PPSGLayoutColumnDTO, aCell As IPPSGCellEntityWithAttributes) As Decimal
        Dim lAuId As Decimal = Decimal.Parse(aColumn.GetFieldNameFromLayout())
        Dim lVersion As Decimal = GetVersionForAttributesBasedOnType(lAuId, aCell)

        Return lVersion
    End Function

    Private Function GetVersionForAttributesBasedOnType(aAuId As Decimal, aCell As IPPSGCellEntityWithAttributes) As Decimal
        ' Only the two supported cell types have a version source; the else branch throws instead
        ' of guessing a version.
        If mCellType = PPSGCellType.Specification Then
            Return GetAttributeVersionForSpecification(aAuId, aCell)
        ElseIf mCellType = PPSGCellType.Request Then
            Return GetAttributeVersionForRequest(aAuId, aCell)
        Else
            Throw New InconsistencyException(String.Format(GetTranslatedException("GetVersionForAttributesBasedOnTypeNotSupported")))
        End If
    End Function

    Private Function GetAttributeVersionForSpecification(aAuId As Decimal, aCell As IPPSGCellEntityWithAttributes) As Decimal
        If Not TypeOf aCell Is RndvSpIiPpsgCell Then
            Throw New InconsistencyException(String.Format(GetTranslatedException("PPSGCellNotExpectedType")))
        End If

        Dim lCellSpecification As RndvSpIiPpsgCell = DirectCast(aCell, RndvSpIiPpsgCell)
        ' Local holds entities tracked by the context, including added but unsaved ones, so a new
        ' link row is found before any database query. Rows are keyed by specification, its
        ' version, both nodes and the attribute id.
        Dim lCorrectAttr As RndvSpIiPpsgAu = Session.Context.RndvSpIiPpsgAu.Local.Where(Function(x) x.SP = lCellSpecification.SP _
                                           AndAlso x.SP_VERSION = lCellSpecification.SP_VERSION _
                                           AndAlso x.ICNODE = lCellSpecification.ICNODE _
                                           AndAlso x.IINODE = lCellSpecification.IINODE _
                                           AndAlso x.AU = aAuId).FirstOrDefault()
        If lCorrectAttr Is Nothing Then
            ' Falls back to the database only when nothing tracked matched.
            lCorrectAttr = Session.Context.RndvSpIiPpsgAu.Where(Function(x) x.SP = lCellSpecification.SP _
                                           AndAlso x.SP_VERSION = lCellSpecification.SP_VERSION _
                                           AndAlso x.ICNODE = lCellSpecification.ICNODE _
                                           AndAlso x.IINODE = lCellSpecification.IINODE _
                                           AndAlso x.AU = aAuId).FirstOrDefault()
        End If
        If lCorrectAttr Is Nothing Then
            Throw New InconsistencyException(String.Format(GetTranslatedException("AttributeForPPSGNotFound"), aAuId))
        End If
        Return lCorrectAttr.AU_VERSION
    End Function

    Private Function GetAttributeVersionForRequest(aAuId As Decimal, aCell As IPPSGCellEntityWithAttributes) As Decimal

        If Not TypeOf aCell Is RndvRqIiPpsgCell Then
            Throw New InconsistencyException(String.Format(GetTranslatedException("PPSGCellNotExpectedType")))
        End If

        Dim lCellRequest As RndvRqIiPpsgCell = DirectCast(aCell, RndvRqIiPpsgCell)
        ' Request rows are matched without a version column: by request, both nodes and the
        ' attribute id.
        Dim lCorrectAttr As RndvRqIiPpsgAu = Session.Context.RndvRqIiPpsgAu.Local.Where(Function(x) x.RQ = lCellRequest.RQ _
                                                   AndAlso x.ICNODE = lCellRequest.ICNODE _
                                                   AndAlso x.IINODE = lCellRequest.IINODE _
                                                   AndAlso x.AU = aAuId).FirstOrDefault()
        If lCorrectAttr Is Nothing Then
            lCorrectAttr = Session.Context.RndvRqIiPpsgAu.Where(Function(x) x.RQ = lCellRequest.RQ _
                                                   AndAlso x.ICNODE = lCellRequest.ICNODE _
                                                   AndAlso x.IINODE = lCellRequest.IINODE _
                                                   AndAlso x.AU = aAuId).FirstOrDefault()
        End If
        If lCorrectAttr Is Nothing Then
            Throw New InconsistencyException(String.Format(GetTranslatedException("AttributeForPPSGNotFound"), aAuId))
        End If
        Return lCorrectAttr.AU_VERSION
    End Function

    Private Function IsOtherLanguageThanDefault() As Boolean
        Dim lLanguageId = LanguageCreator.LanguageId
        ' No language set counts as default; only a set id other than 1 returns True.
        Return If(lLanguageId IsNot Nothing, lLanguageId.Value <> 1, False)
    End Function

    Private Function GetCorrespondingRndvAu(aColumn As PPSGLayoutColumnDTO, aCell As IPPSGCellEntityWithAttributes) As RndvAu

        ' Uses the same id parse and version lookup as the column path of GetCellValueListUpdated,
        ' and throws if the attribute row is absent.
        Dim lAuId As Decimal = Decimal.Parse(aColumn.GetFieldNameFromLayout())
        Dim lVersion As Decimal = GetVersionForRndvAuBasedOnColumn(aColumn, aCell)

        Dim lRndvAu As RndvAu = Session.Context.RndvAu.Where(Function(x) x.AU = lAuId AndAlso x.VERSION = lVersion).FirstOrDefault()
        If lRndvAu Is Nothing Then
            Throw New InconsistencyException(String.Format(GetTranslatedException("AttributeNotFoundVersionAndID"), lAuId, lVersion))
        End If

        Return lRndvAu
    End Function

    Private Function GetSelectedOption(aCell As IPPSGCellEntityWithAttributes, aAttributeFullDto As AttributeDTO) As ValueListBaseDTO


        ' Guard so non-selectable attributes yield Nothing, since their ValueList may not have
        ' been filled.
        If Not HasSelectionEnabled(aAttributeFullDto) Then
            Return Nothing
        End If

        ' The first option whose Value_S equals the cell value wins, so later duplicates are
        ' ignored.
        For Each lOption As ValueListBaseDTO In aAttributeFullDto.ValueList
            If lOption.Value_S = aCell.VALUE_S Then
                Return lOption
            End If
        Next

        Return Nothing
    End Function

    Private Function HasSelectionEnabled(aAttributeFullDto As AttributeDTO) As Boolean
        Dim lFormat As Format = GetFormatOf(aAttributeFullDto)

        ' AndAlso binds tighter than OrElse, so this reads as (List or ExistingValues) and
        ' FixedLengthText, or else Lookup. For example, List with FixedLengthText gives True, any
        ' list type with Lookup gives True, and ExistingValues with any other format gives False.
        If (aAttributeFullDto.ValueListType = ValueListType.List _
            OrElse aAttributeFullDto.ValueListType = ValueListType.ExistingValues) _
            AndAlso lFormat = Format.FixedLengthText OrElse lFormat = Format.Lookup Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function GetFormatOf(aAttributeFullDto As AttributeDTO) As Format
        Dim lFormatName As String = Nothing
        If Not String.IsNullOrEmpty(aAttributeFullDto.Format) Then
            ' Only the first character of the format string picks the Format, so two format
            ' strings sharing a first letter convert to the same value.
            lFormatName = aAttributeFullDto.Format.Substring(0, 1)
        Else
            ' A null or empty format falls back to the configured default format.
            lFormatName = Me.SystemConfiguration.DefaultFormat
        End If
        Return ConversionFunctions.ConvertFormat(lFormatName)
    End Function
End Class
End Namespace
