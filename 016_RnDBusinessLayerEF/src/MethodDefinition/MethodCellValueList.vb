Imports RnD.BusinessLayer.EF.ValueList
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Exceptions
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Model.EF.DataLocalization

Namespace MethodDefinition
Public Class MethodCellValueList
    Inherits ValueListBase(Of RndvMtCellList, RndvMtCellSql, RndvMtCell)

    Friend Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' To retrieve requested entity from value list
    ''' </summary>
    ''' <param name="aParentInstance">Parent Entity</param>
    ''' <param name="aValueListItem">Requested Item </param>
    ''' <returns>Requested entity</returns>
    Protected Overrides Function GetListEntity(aParentInstance As RndvMtCell, aValueListItem As ValueListBaseDTO) As RndvMtCellList

        Return Session.Context.RndvMtCellList.FindFast(Session.Context, aParentInstance.MT, aParentInstance.VERSION, aParentInstance.CELL, aValueListItem.Sequence, 0D)

    End Function

    ''' <summary>
    ''' To retrieve requested entity from value list
    ''' </summary>
    ''' <param name="aParentInstance">Parent Entity</param>
    ''' <returns>Requested entity</returns>
    Protected Overrides Function GetSqlEntity(aParentInstance As RndvMtCell) As RndvMtCellSql

        Return Session.Context.RndvMtCellSql.FindFast(Session.Context, aParentInstance.MT, aParentInstance.VERSION, aParentInstance.CELL)

    End Function

    ''' <summary>
    ''' to get value list from fixed list which defined by user. 
    ''' </summary>
    ''' <param name="aParentInstance">Parent Entity</param>
    ''' <returns>Lambda Expression for value list source database Query</returns>
    Protected Overrides Function GetFixedValueListExpression(aParentInstance As RndvMtCell) As System.Linq.Expressions.Expression(Of System.Func(Of RndvMtCellList, Boolean))
        Return GetMethodCellValueList(aParentInstance)
    End Function

    ''' <summary>
    ''' to check whether fixed list entries exists in local object cache
    ''' </summary>
    ''' <param name="aParentInstance">Parent Entity</param>
    ''' <returns>Lambda Function for value list check in  database Query</returns>
    Protected Overrides Function GetFixedValueListFunc(aParentInstance As RndvMtCell) As Func(Of RndvMtCellList, Boolean)
        ' Must select the same rows as GetMethodCellValueList. This one filters in-memory
        ' entities, the other builds the database query.
        Return Function(x) x.MT = aParentInstance.MT AndAlso x.VERSION = aParentInstance.VERSION AndAlso x.CELL = aParentInstance.CELL
    End Function


    ''' <summary>
    ''' To get all fixed list translations
    ''' </summary>
    ''' <param name="aEntity">Parent Entity</param>
    ''' <param name="aSequence">Sequence</param>
    ''' <param name="aAllLang">All Language flag</param>
    ''' <returns>List of Translations</returns>
    Protected Overrides Function GetFixedValueListTranslations(aEntity As RndvMtCell, aSequence As Decimal, aAllLang As Boolean) As List(Of ILanguageEntityHasValue)
        Return (From x In Session.Context.RndvMtCellListLang
            Where x.MT = aEntity.MT AndAlso x.VERSION = aEntity.VERSION AndAlso x.CELL = aEntity.CELL AndAlso
                  x.INDEX_X = aSequence AndAlso (aAllLang OrElse x.LANG_ID <> Session.LanguageId)).OfType(Of ILanguageEntityHasValue).ToList()
    End Function

    ''' <summary>
    ''' To get all fixed list translations
    ''' </summary>
    ''' <param name="aEntity">Parent Entity</param>
    ''' <returns>Dictionary of Translations which are grouped by sequence and list of translation values for each sequence</returns>
    Protected Overrides Function GetAllFixedValueListTranslations(aEntity As RndvMtCell) As Dictionary(Of Integer, List(Of CustomKeyValuePair(Of Integer, String)))
        ' Loaded translations are used when any exist for this cell. The database is read only
        ' when none are loaded.
        Dim lTranslations As List(Of RndvMtCellListLang) = (From x In Session.Context.RndvMtCellListLang.Local
                                                            Where x.MT = aEntity.MT AndAlso x.VERSION = aEntity.VERSION AndAlso x.CELL = aEntity.CELL _
                                                                  ).ToList()
        If lTranslations.Count = 0 Then
            lTranslations = (From x In Session.Context.RndvMtCellListLang
                             Where x.MT = aEntity.MT AndAlso x.VERSION = aEntity.VERSION AndAlso x.CELL = aEntity.CELL _
                             ).ToList()
        End If
        Dim lDict As New Dictionary(Of Integer, List(Of CustomKeyValuePair(Of Integer, String)))
        Dim lList As List(Of CustomKeyValuePair(Of Integer, String))
        For Each lTranslation In lTranslations
            ' TryGetValue resets lList to Nothing on a miss, so the value left from the previous
            ' iteration is not reused.
            lDict.TryGetValue(Decimal.ToInt32(lTranslation.INDEX_X), lList)
            If lList Is Nothing Then
                lList = New List(Of CustomKeyValuePair(Of Integer, String))
                ' Decimal.ToInt32 drops any fractional part and throws OverflowException outside
                ' the Int32 range. INDEX_X and LANG_ID must be whole Int32 values.
                lDict.Add(Decimal.ToInt32(lTranslation.INDEX_X), lList)
            End If
            lList.Add(New CustomKeyValuePair(Of Integer, String) With {.Key = Decimal.ToInt32(lTranslation.LANG_ID), .Value = lTranslation.VALUE_S})
        Next lTranslation
        Return lDict
    End Function

    ''' <summary>
    ''' To filter all fixed list translations 
    ''' </summary>
    ''' <param name="aParentEntity">Parent Entity</param>
    ''' <param name="aTranslations">Dictionary of Translations which are grouped by sequence and list of translation values for each sequence</param>
    ''' <remarks>This function used as filter to get translation values which related to List of ValueList Entries </remarks>
    Protected Overrides Function GetFilteredFixedValueListTranslations(aParentEntity As RndvMtCellList, aTranslations As Dictionary(Of Integer, List(Of CustomKeyValuePair(Of Integer, String)))) As List(Of CustomKeyValuePair(Of Integer, String))
        Dim lTranslation As List(Of CustomKeyValuePair(Of Integer, String))
        ' Returns Nothing when the entry's INDEX_X has no translations.
        aTranslations.TryGetValue(Decimal.ToInt32(aParentEntity.INDEX_X), lTranslation)
        Return lTranslation
    End Function

    ''' <summary>
    ''' to get value list from fixed list which defined by user. 
    ''' </summary>
    ''' <param name="aEntity">Parent Entity</param>
    ''' <param name="aSequence">Sequence</param>
    ''' <returns>Item value of list entry</returns>
    Protected Overrides Function GetFixedValueListDefaultValue(aEntity As RndvMtCell, aSequence As Decimal) As String
        Dim lValueListEntity As RndvMtCellList = Session.Context.RndvMtCellList.FindFast(Session.Context, aEntity.MT, aEntity.VERSION, aEntity.CELL, aSequence, 0D)
        ' The entry must exist and its default-language property must be non-null, otherwise this
        ' call throws.
        Return LanguageCreator.GetDefaultLanguageProperty(GetType(RndvMtCellList), GeneralMainValuePropertyName, LookUpMainValuePropertyName).GetValue(lValueListEntity).ToString()
    End Function

    ''' <summary>
    ''' If the input format is combo box , the value list will localize. 
    ''' </summary>
    ''' <param name="aEntity">Input Entity</param>
    ''' <returns>Whether value list will localized or not.</returns>
    Protected Overrides Function IsFixedValueListLocalizable(aEntity As RndvMtCell) As Boolean
        Dim lFormatComboBox As Boolean      'Input format is combo box or not.
        ' Only a FORMAT whose first character is "c" or "C" counts as a combo box. A null or blank
        ' FORMAT never localizes.
        lFormatComboBox = (Not String.IsNullOrWhiteSpace( _
            aEntity.FORMAT) AndAlso Char.ToLower(aEntity.FORMAT(0)).Equals("c"c))

        ' Only translations with a non-empty VALUE_S count, and the already loaded entities are
        ' searched first.
        Dim lValueList = Session.Context.RndvMtCellListLang.Local. _
            FirstOrDefault(Function(x) _
                x.MT = aEntity.MT _
            AndAlso x.VERSION = aEntity.VERSION _
            AndAlso x.CELL = aEntity.CELL _
            AndAlso x.VALUE_S IsNot Nothing _
            AndAlso x.VALUE_S <> String.Empty)
        If lFormatComboBox Then
            If lValueList Is Nothing Then
                ' The database is asked only once per parent. After that, an empty local cache is
                ' taken to mean there are no translations.
                If Not WasQueried(aEntity, mQueriedValueListLang) Then
                    Return Session.Context.RndvMtCellListLang.FirstOrDefault( _
                        Function(x) _
                            x.MT = aEntity.MT _
                        AndAlso x.VERSION = aEntity.VERSION _
                        AndAlso x.CELL = aEntity.CELL _
                        AndAlso x.VALUE_S IsNot Nothing _
                        AndAlso x.VALUE_S <> String.Empty) IsNot Nothing
                Else
                    Return False
                End If
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Always rebuilds List
    ''' if the ValueList already exists in the cache, it is removed first
    ''' </summary>
    ''' <returns>Updated State of List</returns>
    Protected Overrides Function GetUpdatedState() As String
        Return What.MethodCellListUpdated.ToString()
    End Function

    ''' <summary>
    ''' Builds List, if not already in the cache and returns
    ''' </summary>
    ''' <returns>Created State of List</returns>
    Protected Overrides Function GetCreatedState() As String
        Return What.METHOD_CELL_LIST_FILLED.ToString()
    End Function

    Private mQueriedValueList As New List(Of Double)

    ''' <summary>
    ''' generates a unique ID for the ValueList
    ''' </summary>
    ''' <returns>ID as double</returns>
    Protected Overrides Function GetIdentification(ByVal aParentInstance As RndvMtCell) As Double
        Dim lId1, lId2, lMT, lVERSION, lCELL As Decimal

        lMT = aParentInstance.MT
        lVERSION = aParentInstance.VERSION
        '1. Cantor
        lId1 = ((lMT + lVERSION) * (lMT + lVERSION + 1)) / 2 + lMT
        Dim lInd As Integer
        ' The first pairing is replaced by its position in mQueriedValueList, so keys stay small
        ' but depend on the order in which parents were seen. They are unique only within this
        ' instance.
        lInd = mQueriedValueList.IndexOf(lId1)
        If lInd.Equals(-1) Then
            lMT = mQueriedValueList.Count
            mQueriedValueList.Add(lId1)
        Else
            lMT = lInd
        End If
        lCELL = aParentInstance.CELL
        ' The second pairing combines that position with CELL, e.g. position 0 and CELL 4 give (4
        ' * 5) / 2 + 0 = 10.
        lId2 = ((lMT + lCELL) * (lMT + lCELL + 1)) / 2 + lMT

        Return lId2
    End Function

    ''' <summary>
    ''' Builds the filter for the fixed list entries of a method cell
    ''' </summary>
    ''' <param name="aParentInstance">Parent Entity</param>
    ''' <returns>Lambda Expression for value list source database Query</returns>
    Private Shared Function GetMethodCellValueList(aParentInstance As RndvMtCell) As System.Linq.Expressions.Expression(Of System.Func(Of RndvMtCellList, Boolean))
        ' Must stay in step with GetFixedValueListFunc.
        Return Function(x) x.MT = aParentInstance.MT AndAlso x.VERSION = aParentInstance.VERSION AndAlso x.CELL = aParentInstance.CELL
    End Function

End Class
End Namespace
