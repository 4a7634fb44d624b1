' Describes a named group in a component tree, extending IComponentTreeNode with an Items list of
' further nodes. It adds settable quantities, percent display options and read-only translations.
Imports System.Collections.Generic
Imports RnD.Common
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Model
    Public Interface IComponentGroup
        Inherits IComponentTreeNode

        ReadOnly Property Name As String
        ''' <summary>
        ''' Items, Quantity, AbsoluteQuantity and ShowPercent can be assigned; Name, Format,
        ''' RelativeChildQuantities and Translations cannot.
        ''' </summary>
        Property Items As List(Of IComponentTreeNode)
        Property Quantity As Nullable(Of Decimal)
        Property AbsoluteQuantity As Nullable(Of Decimal)
        ReadOnly Property Format As String
        Property ShowPercent As Enums.NullableBool
        ReadOnly Property RelativeChildQuantities As Enums.NullableBool
        ReadOnly Property Translations As List(Of TranslationDTO)
    End Interface
End Namespace
