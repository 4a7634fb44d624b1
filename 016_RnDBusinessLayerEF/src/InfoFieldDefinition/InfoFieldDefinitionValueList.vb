' Supplies the data access that a generic value-list base needs for info field definition values.
' Entries in RndvIeList belong to a parent RndvIe by its IE and VERSION and are told apart by a
' sequence number, and each parent has one RndvIeSql record. Translations are RndvIeListLang rows
' with the same IE, VERSION and SEQ plus a LANG_ID. GetAllFixedValueListTranslations builds a
' sequence-keyed lookup for one parent, and GetFilteredFixedValueListTranslations reads a single
' entry's part of it, so the lookup must be built first.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.ValueList
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.DataLocalization
Imports RnD.Model.EF.ExtensionMethods

Namespace InfoFieldDefinition

    Public Class InfoFieldDefinitionValueList
        Inherits ValueList.ValueListBase(Of RndvIeList, RndvIeSql, RndvIe)

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Protected Overrides Function GetListEntity(ByVal aParentInstance As RndvIe, ByVal aValueListItem As Global.RnD.BusinessLayer.Interfaces.Model.ValueListBaseDTO) As RndvIeList
            Return Session.Context.RndvIeList.FindFast(Session.Context, aParentInstance.IE, aParentInstance.VERSION, aValueListItem.Sequence)
        End Function

        Protected Overrides Function GetSqlEntity(ByVal aParentInstance As RndvIe) As RndvIeSql
            Return Session.Context.RndvIeSql.FindFast(Session.Context, aParentInstance.IE, aParentInstance.VERSION)
        End Function

        ''' <summary>
        ''' Returned as an expression tree so a query provider can translate the IE and VERSION
        ''' match; it must select the same rows as the predicate in GetFixedValueListFunc.
        ''' </summary>
        Protected Overrides Function GetFixedValueListExpression(ByVal aParentInstance As RndvIe) As Expressions.Expression(Of Func(Of RndvIeList, Boolean))
            Return GetInfoFieldDefintionValueList(aParentInstance)
        End Function

        ''' <summary>
        ''' The same IE and VERSION match as a compiled delegate, for filtering rows already in
        ''' memory.
        ''' </summary>
        Protected Overrides Function GetFixedValueListFunc(ByVal aParentInstance As RndvIe) As Func(Of RndvIeList, Boolean)
            Return Function(x) x.IE = aParentInstance.IE AndAlso x.VERSION = aParentInstance.VERSION
        End Function

        Protected Overrides Function GetFixedValueListDefaultValue(ByVal aEntity As RndvIe, ByVal aSequence As Decimal) As String
            Dim lFixedValueListElement As RndvIeList = Session.Context.RndvIeList.FindFast(Session.Context, aEntity.IE, aEntity.VERSION, aSequence)

            ' The entry's text comes from whichever property LanguageCreator names for the default
            ' language, read by reflection and turned into a string.
            Return LanguageCreator.GetDefaultLanguageProperty(GetType(RndvIeList), GeneralMainValuePropertyName, LookUpMainValuePropertyName).GetValue(lFixedValueListElement).ToString

        End Function

        Protected Overrides Function GetFixedValueListTranslations(ByVal aParentInstance As RndvIe, ByVal aSequence As Decimal, ByVal aAllLang As Boolean) As List(Of ILanguageEntityHasValue)
            ' The session's own language is excluded unless all languages are asked for.
            Return Session.Context.RndvIeListLang.Where(Function(x) x.IE = aParentInstance.IE _
                                                               AndAlso x.VERSION = aParentInstance.VERSION _
                                                               AndAlso x.SEQ = aSequence _
                                                               AndAlso (aAllLang OrElse x.LANG_ID <> Session.LanguageId)).OfType(Of ILanguageEntityHasValue).ToList
        End Function

        Protected Overrides Function GetAllFixedValueListTranslations(ByVal aEntity As RndvIe) As Dictionary(Of Integer, List(Of CustomKeyValuePair(Of Integer, String)))
            Dim lTranslations As List(Of RndvIeListLang) = Session.Context.RndvIeListLang.Where(Function(x) x.IE = aEntity.IE AndAlso x.VERSION = aEntity.VERSION).ToList
            Dim lTempList As List(Of CustomKeyValuePair(Of Integer, String))
            Dim lInfoFieldDefinitionsTranslations As New Dictionary(Of Integer, List(Of CustomKeyValuePair(Of Integer, String)))
            For Each lTranslation As RndvIeListLang In lTranslations
                ' TryGetValue sets lTempList to Nothing when the sequence is new, and the check
                ' below relies on that because the variable is reused across iterations. ToInt32
                ' truncates the decimal sequence toward zero and throws OverflowException outside
                ' the Integer range.
                lInfoFieldDefinitionsTranslations.TryGetValue(Decimal.ToInt32(lTranslation.SEQ), lTempList)
                If lTempList Is Nothing Then
                    lTempList = New List(Of CustomKeyValuePair(Of Integer, String))
                    lInfoFieldDefinitionsTranslations.Add(Decimal.ToInt32(lTranslation.SEQ), lTempList)
                End If
                ' Each pair maps a language id to that language's text, so one sequence collects
                ' one pair per translated language.
                lTempList.Add(New CustomKeyValuePair(Of Integer, String) With {.Key = Decimal.ToInt32(lTranslation.LANG_ID), .Value = lTranslation.VALUE})
            Next
            Return lInfoFieldDefinitionsTranslations
        End Function

        Protected Overrides Function GetFilteredFixedValueListTranslations(ByVal aParentEntity As RndvIeList, ByVal aTranslations As Dictionary(Of Integer, List(Of CustomKeyValuePair(Of Integer, String)))) As List(Of CustomKeyValuePair(Of Integer, String))
            Dim lInfoFieldDefinitionsTranslations As List(Of CustomKeyValuePair(Of Integer, String))
            ' Returns Nothing when the entry's sequence has no translations in the dictionary.
            aTranslations.TryGetValue(Decimal.ToInt32(aParentEntity.SEQ), lInfoFieldDefinitionsTranslations)
            Return lInfoFieldDefinitionsTranslations
        End Function

        Protected Overrides Function IsFixedValueListLocalizable(ByVal aEntity As RndvIe) As Boolean
            ' Only a format whose first character is c or C counts, and such a list is localizable
            ' once any translation row holds non-empty text.
            If Not String.IsNullOrWhiteSpace(aEntity.FORMAT) AndAlso Char.ToLower(aEntity.FORMAT.Chars(0)).Equals("c"c) Then
                Return Session.Context.RndvIeListLang.Any(Function(x) x.IE = aEntity.IE AndAlso x.VERSION = aEntity.VERSION AndAlso x.VALUE IsNot Nothing AndAlso x.VALUE <> String.Empty)
            End If
            Return False
        End Function

        Protected Overrides Function GetUpdatedState() As String
            Return What.UpdInfFldDef.ToString
        End Function

        ''' <summary>
        ''' Creation reports the same state string as an update.
        ''' </summary>
        Protected Overrides Function GetCreatedState() As String
            Return What.UpdInfFldDef.ToString
        End Function

        Protected Overrides Function GetIdentification(aParentInstance As RndvIe) As Double
            Dim lIE As Decimal = aParentInstance.IE
            Dim lVERSION As Decimal = aParentInstance.VERSION
            ' Cantor pairing of IE and VERSION: for IE 3 and VERSION 2, (5 * 6) / 2 + 3 = 18.
            ' Distinct pairs of non-negative whole numbers give distinct results, and the decimal
            ' result widens to Double.
            Return ((lIE + lVERSION) * (lIE + lVERSION + 1)) / 2 + lIE
        End Function

        Private Shared Function GetInfoFieldDefintionValueList(ByVal aParentInstance As RndvIe) As Expressions.Expression(Of Func(Of RndvIeList, Boolean))
            Return Function(x) x.IE = aParentInstance.IE AndAlso x.VERSION = aParentInstance.VERSION
        End Function

    End Class

End Namespace
