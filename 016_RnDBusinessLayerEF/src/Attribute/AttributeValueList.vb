' Supplies the attribute-specific lookups that ValueListBase calls to manage the fixed value list
' of an RndvAu parent. Each lookup keys on the parent's AU and VERSION, and list items also key on
' SEQ. List rows, the SQL row and translations are read through the session's context.
' Translations come from rows already tracked in the context, and the store is queried only when
' none are found there.
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.DataLocalization
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.ValueList

Namespace Attribute
    Public Class AttributeValueList
        Inherits ValueListBase(Of RndvAuList, RndvAuSql, RndvAu)

        Public Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub


        ''' <summary>
        ''' FindFast receives the context as well as the full key: the parent's AU and VERSION plus
        ''' the item's Sequence.
        ''' </summary>
        Protected Overrides Function GetListEntity(aParentInstance As RndvAu, aValueListItem As ValueListBaseDTO) As RndvAuList
            Return Me.Session.Context.RndvAuList.FindFast(Me.Session.Context, aParentInstance.AU, aParentInstance.VERSION, aValueListItem.Sequence)
        End Function

        Protected Overrides Function GetSqlEntity(aParentInstance As RndvAu) As RndvAuSql
            Return Me.Session.Context.RndvAuSql.FindFast(Me.Session.Context, aParentInstance.AU, aParentInstance.VERSION)
        End Function

        ''' <summary>
        ''' The expression form can be translated by a query provider. GetFixedValueListFunc builds
        ''' the same predicate as a delegate for in-memory filtering, so the two must stay in
        ''' agreement.
        ''' </summary>
        Protected Overrides Function GetFixedValueListExpression(aParentInstance As RndvAu) As Expression(Of Func(Of RndvAuList, Boolean))
            Return New GetValueListFunction(Of RndvAuList, RndvAu)(AddressOf GetAttributeValueList).Invoke(aParentInstance)
        End Function

        Protected Overrides Function GetFixedValueListFunc(aParentInstance As RndvAu) As Func(Of RndvAuList, Boolean)
            Return Function(x) x.AU = aParentInstance.AU AndAlso x.VERSION = aParentInstance.VERSION
        End Function

        ''' <summary>
        ''' Groups translations by item SEQ. For example, rows (SEQ 1, LANG 2, "a") and (SEQ 1, LANG
        ''' 3, "b") give {1: [(2,"a"), (3,"b")]}. Decimal.ToInt32 truncates fractions and throws
        ''' OverflowException outside the Int32 range.
        ''' </summary>
        Protected Overrides Function GetAllFixedValueListTranslations(aEntity As RndvAu) As Dictionary(Of Integer, List(Of CustomKeyValuePair(Of Integer, String)))
            Dim lLangVersions As List(Of RndvAuListLang) = Me.Session.Context.RndvAuListLang.Local.Where(Function(x) x.AU = aEntity.AU AndAlso x.VERSION = aEntity.VERSION).ToList()
            ' The store is queried only when no translation for this parent is tracked locally. If
            ' any are tracked, only those are used.
            If lLangVersions.Count = 0 Then
                lLangVersions = Me.Session.Context.RndvAuListLang.Where(Function(x) x.AU = aEntity.AU AndAlso x.VERSION = aEntity.VERSION).ToList()
            End If
            Dim lDictionary As New Dictionary(Of Integer, List(Of CustomKeyValuePair(Of Integer, String)))
            Dim lTemp As List(Of CustomKeyValuePair(Of Integer, String))
            For Each lLanguage As RndvAuListLang In lLangVersions
                ' TryGetValue resets lTemp to Nothing when the SEQ is missing, so a list from the
                ' previous iteration is never reused.
                lDictionary.TryGetValue(Decimal.ToInt32(lLanguage.SEQ), lTemp)
                If lTemp Is Nothing Then
                    lTemp = New List(Of CustomKeyValuePair(Of Integer, String))
                    lDictionary.Add(Decimal.ToInt32(lLanguage.SEQ), lTemp)
                End If
                lTemp.Add(New CustomKeyValuePair(Of Integer, String) With {.Key = Decimal.ToInt32(lLanguage.LANG_ID), .Value = lLanguage.VALUE})
            Next
            Return lDictionary
        End Function

        Protected Overrides Function GetFilteredFixedValueListTranslations(aParentEntity As RndvAuList, aTranslations As Dictionary(Of Integer, List(Of CustomKeyValuePair(Of Integer, String)))) As List(Of CustomKeyValuePair(Of Integer, String))
            Dim lExtractedTranslations As List(Of CustomKeyValuePair(Of Integer, String))
            ' Returns Nothing when the item's SEQ has no entry in the dictionary.
            aTranslations.TryGetValue(Decimal.ToInt32(aParentEntity.SEQ), lExtractedTranslations)
            Return lExtractedTranslations
        End Function

        Protected Overrides Function GetFixedValueListDefaultValue(aEntity As RndvAu, aSequence As Decimal) As String
            Dim lEntity As RndvAuList = Me.Session.Context.RndvAuList.FindFast(Me.Session.Context, aEntity.AU, aEntity.VERSION, aSequence)
            ' LanguageCreator picks the RndvAuList property that holds the main value in the
            ' default language, and that property is read by reflection from the located row.
            Return LanguageCreator.GetDefaultLanguageProperty(GetType(RndvAuList), GeneralMainValuePropertyName, LookUpMainValuePropertyName).GetValue(lEntity).ToString()
        End Function

        Protected Overrides Function GetFixedValueListTranslations(aParentInstance As RndvAu, aSequence As Decimal, aAllLang As Boolean) As List(Of ILanguageEntityHasValue)
            ' Translations in the session's own language are left out unless all languages are asked for.
            Return Me.Session.Context.RndvAuListLang.Where(Function(x) x.AU = aParentInstance.AU AndAlso x.VERSION = aParentInstance.VERSION AndAlso x.SEQ = aSequence AndAlso (aAllLang OrElse x.LANG_ID <> Me.Session.LanguageId)).OfType(Of ILanguageEntityHasValue).ToList()
        End Function

        Protected Overrides Function IsFixedValueListLocalizable(aEntity As RndvAu) As Boolean
            ' Returns True as soon as any tracked translation has a non-empty VALUE. Otherwise the
            ' store is searched only while WasQueried reports that this parent has not been
            ' queried yet, and False is returned after that.
            If Me.Session.Context.RndvAuListLang.Local.FirstOrDefault(Function(x) x.AU = aEntity.AU AndAlso x.VERSION = aEntity.VERSION AndAlso x.VALUE IsNot Nothing AndAlso x.VALUE <> String.Empty) IsNot Nothing Then
                Return True
            Else
                If Not WasQueried(aEntity, Me.mQueriedValueListLang) Then
                    Return Not Me.Session.Context.RndvAuListLang.FirstOrDefault(Function(x) x.AU = aEntity.AU AndAlso x.VERSION = aEntity.VERSION AndAlso x.VALUE IsNot Nothing AndAlso x.VALUE <> String.Empty) Is Nothing
                Else
                    Return False
                End If
            End If
        End Function

        Protected Overrides Function GetUpdatedState() As String
            Return What.RndvAuAttrValUpdated.ToString()
        End Function

        Protected Overrides Function GetCreatedState() As String
            Return What.RndvAuAttrValCreated.ToString()
        End Function

        ''' <summary>
        ''' Uses the Cantor pairing of AU and VERSION. For example, AU 3 and VERSION 2 give
        ''' (5*6)/2+3 = 18. Distinct non-negative integer pairs map to distinct numbers.
        ''' </summary>
        Protected Overrides Function GetIdentification(aParentInstance As RndvAu) As Double
            Dim x As Decimal = aParentInstance.AU
            Dim y As Decimal = aParentInstance.VERSION
            Return ((x + y) * (x + y + 1)) / 2 + x
        End Function

        ''' <summary>
        ''' Declared Shared with the GetValueListFunction signature so AddressOf can wrap it.
        ''' </summary>
        Private Shared Function GetAttributeValueList(aParentInstance As RndvAu) As Expression(Of Func(Of RndvAuList, Boolean))
            Return Function(x) x.AU = aParentInstance.AU AndAlso x.VERSION = aParentInstance.VERSION
        End Function


    End Class
End Namespace
