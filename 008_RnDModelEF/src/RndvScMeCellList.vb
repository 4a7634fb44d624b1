' Represents one cell of a list-style record, identified by the ten properties tagged EntityKey,
' with its value held as a number and as a string. VALUE_S chooses where the string goes from
' whether a language-update delegate is attached. With a delegate, writes go to that delegate.
' Without one, writes go to VALUE_S_MAIN. Either way, VALUE_S_COMPUTED_TEMP keeps the latest
' value. Language rows live in the RndvScMeCellListLang collection, which LanguageView exposes and
' AttachLanguageEntity adds to.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.MetaData
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Linq.Expressions
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

Public Class RndvScMeCellList
    Inherits BaseEntity
    Implements IEventRules,
               IHasLanguageEntity

    ''' <summary>
    ''' This is what VALUE_S returns while a delegate is attached, because that write path never
    ''' sets VALUE_S_MAIN.
    ''' </summary>
    Private Property VALUE_S_COMPUTED_TEMP As String = VALUE_S_COMPUTED

    <IgnoreTrack>
    Public Property VALUE_S As String
        Get
            ' With a delegate, reads come from the cached value. Without one, they come from the
            ' stored main column.
            If DirectCast(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALUE_S_COMPUTED_TEMP
            Else
                Return VALUE_S_MAIN
            End If
        End Get
        Set(ByVal value As String)
            ' Blank input is stored as Nothing, so "  " and "" both become Nothing.
            If     (String.IsNullOrWhiteSpace(value))     Then
            	value = Nothing
            End If
            If DirectCast(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws if the metadata cache lists zero or several VALUE_S entries for
                ' this type name.
                DirectCast(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvScMeCellList").Single(Function(x) x.Name = "VALUE_S"), value, Me)
            Else
                VALUE_S_MAIN = value
            End If
            ' The cache is updated in both branches, so reading VALUE_S right after a write
            ' returns the value just written.
            VALUE_S_COMPUTED_TEMP = value
        End Set
    End Property

    <IgnoreSerialization>
    Private Property AddLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' ToList builds a new list, so adding to the returned collection does not change the
            ' entity's language rows.
            Return RndvScMeCellListLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' A Nothing argument is ignored rather than added.
        If aLangEntity IsNot Nothing Then
            RndvScMeCellListLang.Add(aLangEntity)
        End If
    End Sub

    <EntityKey(1)>
    Public Property SC As Decimal
    <EntityKey(2)>
    Public Property PG As Decimal
    <EntityKey(3)>
    Public Property PGNODE As Decimal
    <EntityKey(4)>
    Public Property PA As Decimal
    <EntityKey(5)>
    Public Property PANODE As Decimal
    <EntityKey(6)>
    Public Property [ME] As Decimal
    <EntityKey(7)>
    Public Property MENODE As Decimal
    ''' <summary>
    ''' REANALYSIS has no EntityKey tag, so it is not part of the key.
    ''' </summary>
    Public Property REANALYSIS As Decimal
    <EntityKey(9)>
    Public Property CELL As Decimal
    <EntityKey(10)>
    Public Property INDEX_X As Decimal
    <EntityKey(11)>
    Public Property INDEX_Y As Decimal
    Public Property VALUE_F As Double?

    Private _VALUE_S_COMPUTED As String
    <Obsolete>
    Public Property VALUE_S_COMPUTED As String
        Get
            Return _VALUE_S_COMPUTED
        End Get
        Protected Set(ByVal value As String)
            _VALUE_S_COMPUTED = value
            ' Loading the computed value also refreshes the cache that VALUE_S reads.
            VALUE_S_COMPUTED_TEMP = value
        End Set
    End Property

    Private _VALUE_S_MAIN As String
    <Obsolete>
    Public Property VALUE_S_MAIN As String
        Get
            Return _VALUE_S_MAIN
        End Get
        Protected Set(ByVal value As String)
            _VALUE_S_MAIN = value
        End Set
    End Property

    Private _SELECTED_STR As String
    <Obsolete>
    Public Property SELECTED_STR As String
        Get
            Return _SELECTED_STR
        End Get
        Protected Set(ByVal value As String)
            _SELECTED_STR = value
        End Set
    End Property

    Public Property SELECTED As ThreeState
        Get
            ' The stored string is converted by EdmFunctions on read, and writes store the enum's
            ' description text.
            Return EdmFunctions.ConvertThreeState(SELECTED_STR)
        End Get
        Set(ByVal value As ThreeState)
            SELECTED_STR = value.GetDescription()
        End Set
    End Property

    Public Sub New()

        ' The collection starts empty, so the language members can add to and read from it on a
        ' new instance.
        Me.RndvScMeCellListLang = New HashSet(Of RndvScMeCellListLang)()
    End Sub

    Public Overridable Property RndvScMeCellListLang As ICollection(Of RndvScMeCellListLang)

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
