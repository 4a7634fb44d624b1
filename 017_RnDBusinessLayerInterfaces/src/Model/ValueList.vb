' Defines a value list item, holding a sequence, a numeric value, a text value and localized
' texts, and a generic list of such items that also carries a selected item and a multi-language
' flag. The list opts in to JSON member serialization, so Newtonsoft writes only its Values array,
' and reading goes through the constructor marked JsonConstructor.
Imports System.Collections.Generic
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Model
Imports RnD.Common.Utilities
Imports System.ComponentModel
Imports Newtonsoft.Json

Namespace Model

    ''' <summary>Define a value list item</summary>
    Public Class ValueListBaseDTO
        Inherits BaseDTO
        Implements IValueListItem

        Public Property Sequence As Decimal? Implements IValueListItem.Sequence

        Public Property Value_F As Double? Implements IValueListItem.Value_F

        Public Property Value_S As String Implements IValueListItem.Value_S

        Public Property LocalizedValues As List(Of CustomKeyValuePair(Of Integer, String)) Implements IValueListItem.LocalizedValues

        ''' <summary>
        ''' Gives 0 when LocalizedValues is Nothing, otherwise its count; for example, three
        ''' localized pairs give 3.
        ''' </summary>
        Public ReadOnly Property Length As Integer
            Get
                Return If(LocalizedValues Is Nothing, 0, LocalizedValues.Count)
            End Get
        End Property

        ''' <summary>
        ''' Same count as Length, but as a Long via LongCount.
        ''' </summary>
        Public ReadOnly Property LongLength As Long
            Get
                Return If(LocalizedValues Is Nothing, 0, LocalizedValues.LongCount)
            End Get
        End Property

    End Class

    ''' <summary>Define a value list </summary>
    <JsonObject(MemberSerialization.OptIn)>
    Public Class ValueList(Of T As IValueListItem)
        Inherits List(Of T)
        Implements IValueList

        Public Sub New()

        End Sub

        Public Sub New(ByVal aCapacity As Integer)
            MyBase.New(aCapacity)
        End Sub

        Public Sub New(ByVal aSource As IEnumerable(Of T))
            MyBase.New(aSource)
        End Sub

        <JsonConstructor>
        Public Sub New(SelectedValue As ValueListBaseDTO, IsMultiLang As Boolean, Values As IEnumerable(Of T))
            ' A Values of Nothing becomes an empty list, because the base List constructor throws
            ' on a null collection.
            MyBase.New(If(Values Is Nothing, New List(Of T), Values))
            Me.SelectedValue = SelectedValue
            Me.IsMultiLang = IsMultiLang
        End Sub


        ''' <summary>
        ''' Contains valuelist currently selected values
        ''' </summary>
        Public Property SelectedValue As IValueListItem Implements IValueList.SelectedValue
        Public Property IsMultiLang As Boolean Implements IValueList.IsMultiLang

        <JsonProperty>
        Public ReadOnly Property Values As T()
            Get
                ' Each read builds a new array copy, so editing the returned array leaves the list
                ' unchanged.
                Return Me.ToArray
            End Get
        End Property

    End Class

End Namespace
