' Describes one info profile attached to a protocol version: its sequence, protection and hidden
' flags, its own scheduling frequency and its attributes.
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Model
Public Class ProtocolInfoProfileDTO
    Inherits BaseDTO

    Public Property Protocol As Decimal?
    Public Property Version As Decimal?
    Public Property InfoProfile As Decimal?
    ''' <summary>
    ''' InfoProfileVersion is not nullable, unlike InfoProfile, so it reads as zero when never set.
    ''' </summary>
    Public Property InfoProfileVersion As Decimal
    Public Property Sequence As Decimal?
    Public Property IsProtected As ThreeState
    Public Property IsHidden As ThreeState
    Public Property FrequencyType As FrequencyType
    Public Property FrequencyValue As Decimal
    Public Property FrequencyUnit As String
    Public Property InvertFrequency As NullableBool
    Public Property LastScheduled As Nullable(Of DateTimeOffset)
    Public Property LastCount As Decimal
    Public Property LastValue As String
    Public Property InheritAttributes As ThreeState
    ''' <summary>
    ''' Declares a 20-character limit on ShortDescription through data annotations.
    ''' </summary>
    <MaxLength(20)>
    Public Property ShortDescription As String
    Public Property UseCurrentVersion As Boolean
    <ChildObjectAttribute>
    Public Property Attributes As IEnumerable(Of AttributeDTO)

End Class
End Namespace
