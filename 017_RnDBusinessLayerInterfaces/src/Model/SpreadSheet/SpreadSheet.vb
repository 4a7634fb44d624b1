' These data contracts describe a spreadsheet document. SpreadSheetDTO holds its worksheets,
' defined names and custom settings, each WorkSheetDTO holds its column and row lists, and each
' row holds its cells. Two serializers read the same classes: the DataContract and DataMember
' attributes drive the data contract serializer, while the YAXLib attributes shape a separate XML
' form. Parent IDs are therefore kept out of the YAX XML, and some are written by neither
' serializer.
Imports System.Collections.Generic
Imports System.Runtime.Serialization
Imports RnD.Common.Enums
Imports RnD.Common.Attributes
Imports System.ComponentModel.DataAnnotations
Imports YAXLib
Imports RnD.Common.Interfaces
Imports RnD.Common.Model

Namespace Model.SpreadSheet

  ''' <summary>
  ''' The Root level business object that is associated with a given document
  ''' </summary>
  <DataContract()>
  Public Class SpreadSheetDTO
    Implements IBaseDTO

    ''' <summary>
    ''' With EmitDefaultValue:=False, a member holding its default is left out of the output. An ID
    ''' of Nothing is omitted rather than written as null.
    ''' </summary>
    <DataMember(EmitDefaultValue:=False)>
    <IgnoreCompare()>
    Public Property ID As Decimal?

    <DataMember(EmitDefaultValue:=False)>
    Public Property ActiveSheet As String

    <DataMember(EmitDefaultValue:=False)>
    Public Property Sheets As List(Of WorkSheetDTO)

    <DataMember(EmitDefaultValue:=False)>
    Public Property Custom As SpreadSheetCustomDTO

    ''' <summary>
    ''' Only Names starts as an empty list on a constructed instance. The data contract serializer
    ''' runs no initializers, so a payload without Names still yields Nothing.
    ''' </summary>
    <DataMember(EmitDefaultValue:=False)>
    Public Property Names As New List(Of SpreadsheetNameDTO)

    ''' <summary>
    ''' Sent over the data contract but left out of the YAX XML.
    ''' </summary>
    <DataMember(EmitDefaultValue:=False)>
    <YAXDontSerialize>
    Public Property HasDependentFormulas As Boolean

    ''' <summary>
    ''' The name is computed once per class. The setter discards its value, so deserializers can
    ''' assign TypeName harmlessly and the getter always returns "SpreadSheetDTO".
    ''' </summary>
    Private Shared ReadOnly mTypeName As String = GetType(SpreadSheetDTO).Name
    Public Property TypeName As String Implements IBaseDTO.TypeName
      Get
        Return mTypeName
      End Get
      Set(value As String)
      End Set
    End Property

  End Class

  ''' <summary>
  ''' The WorkSheet business object the DOT Namespace Object model
  ''' </summary>
  <DataContract()>
  Public Class WorkSheetDTO
    Implements IBaseDTO

    <DataMember(EmitDefaultValue:=False)>
    <IgnoreCompare()>
    <YAXDontSerialize>
    Public Property SpreadSheetID As Decimal

    ''' <summary>
    ''' Unlike the other members, ID has no EmitDefaultValue:=False, so it is written even when it
    ''' is zero.
    ''' </summary>
    <DataMember()>
    <YAXDontSerialize>
    Public Property ID As Decimal

    <DataMember(EmitDefaultValue:=False)>
    Public Property ActiveCell As String

    ''' <summary>
    ''' YAXAttributeForClass writes Name as an attribute of the worksheet element rather than as a
    ''' child element.
    ''' </summary>
    <DataMember(EmitDefaultValue:=False)>
    <YAXAttributeForClass()>
    Public Property Name As String

    <DataMember(EmitDefaultValue:=False)>
    Public Property Selection As String

    <DataMember(EmitDefaultValue:=False)>
    Public Property Columns As List(Of SheetColumnDTO)

    <DataMember(EmitDefaultValue:=False)>
    Public Property Rows As List(Of SheetRowDTO)

    <DataMember(EmitDefaultValue:=False)>
    Public Property MergedCells As List(Of String)

    <DataMember(EmitDefaultValue:=False)>
    Public Property FrozenColumns As Decimal?

    <DataMember(EmitDefaultValue:=False)>
    Public Property FrozenRows As Decimal?

    <DataMember(EmitDefaultValue:=False)>
    Public Property ShowGridLines As Boolean?

    ''' <summary>
    ''' Comment and LastComment have no DataMember, so the data contract serializer skips them
    ''' inside this DataContract class.
    ''' </summary>
    Public Property Comment As String
    Public Property LastComment As String

    Private Shared ReadOnly mTypeName As String = GetType(WorkSheetDTO).Name
    Public Property TypeName As String Implements IBaseDTO.TypeName
      Get
        Return mTypeName
      End Get
      Set(value As String)
      End Set
    End Property

  End Class

  ''' <summary>
  ''' Columns and Rows use plain DataMember, so they are written even when they are Nothing.
  ''' </summary>
  <DataContract()>
  Public Class SpreadSheetCustomDTO
    <DataMember>
    Public Property Columns As Decimal?

    <DataMember>
    Public Property Rows As Decimal?

    <DataMember(EmitDefaultValue:=False)>
    Public Property Changes As Dictionary(Of String, SpreadSheetChangeTracker)

    ''' <summary>
    ''' MeasurementRanges and SkipChanges are public fields, and DataMember opts fields in just as
    ''' it does properties.
    ''' </summary>
    <DataMember(EmitDefaultValue:=False)>
    Public MeasurementRanges As MeasurementRangesConfig

    <DataMember(EmitDefaultValue:=False)>
    Public SkipChanges As Boolean
  End Class

  ''' <summary>
  ''' This class has no DataContract attribute. When it is reached through SpreadSheetCustomDTO, the
  ''' data contract serializer handles it as a plain type and serializes its public fields.
  ''' </summary>
  Public Class MeasurementRangesConfig
    Public ComponentType As SpreadSheetComponentType?
    Public ComponentColumn As String
    Public Component As Decimal?
    Public HasHeaders As Boolean
    Public Target As String
    Public Dilution As String
    Public DilutionType As SpreadSheetDilutionType?
  End Class

  Public Class SpreadSheetChangeTracker
    Public Property Rows As Dictionary(Of Decimal, List(Of Decimal))
    Public Property OldName As String
    Public Property AlteredRowStart As Decimal?
    Public Property AlteredColumnStart As Decimal?
  End Class

  <DataContract()>
  Public Class SpreadSheetMeasurementRangesDTO
    <DataMember(EmitDefaultValue:=False)>
    Public Data As Dictionary(Of Integer, MeasurementRangesData)

    <DataMember(EmitDefaultValue:=False)>
    Public Context As MethodCellHeaderDTO

    <DataMember(EmitDefaultValue:=False)>
    Public Result As Dictionary(Of Integer, FormattedValueDTO)

    ''' <summary>
    ''' Error is bracketed because it is a Visual Basic keyword. It is written even when Nothing.
    ''' </summary>
    <DataMember>
    Public [Error] As String
  End Class

  Public Class MeasurementRangesData
    Public Component As String
    Public ComponentId As Decimal?
    Public Dilution As Double?
    Public Value As Decimal?
  End Class

  <DataContract()>
  Public Class SheetRowDTO
    Implements IBaseDTO

    ''' <summary>
    ''' SpreadSheetID and WorkSheetID have neither DataMember nor YAX output, so neither serializer
    ''' writes them.
    ''' </summary>
    <YAXDontSerialize>
    Public Property SpreadSheetID As Decimal

    <YAXDontSerialize>
    Public Property WorkSheetID As Decimal

    ''' <summary>
    ''' ID is serialized under the name "Index", and the YAX form writes it as an attribute of the
    ''' row element.
    ''' </summary>
    <DataMember(Name:="Index")>
    <YAXAttributeForClass()>
    Public Property ID As Decimal

    <DataMember(EmitDefaultValue:=False)>
    <YAXAttributeForClass()>
    Public Property Height As Decimal?

    <DataMember(EmitDefaultValue:=False)>
    Public Property Cells As List(Of SheetCellDTO)
    ''' <summary>
    ''' Same fixed-name pattern as SpreadSheetDTO.TypeName: the setter ignores its value.
    ''' </summary>
    Private Shared ReadOnly mTypeName As String = GetType(SheetRowDTO).Name
    Public Property TypeName As String Implements IBaseDTO.TypeName
      Get
        Return mTypeName
      End Get
      Set(value As String)
      End Set
    End Property
  End Class


  <DataContract()>
  Public Class SheetColumnDTO
    <YAXDontSerialize>
    Public Property SpreadSheetID As Decimal

    <YAXDontSerialize>
    Public Property WorkSheetID As Decimal

    <DataMember(Name:="Index")>
    <YAXAttributeForClass()>
    Public Property ID As Decimal

    <DataMember(EmitDefaultValue:=False)>
    <YAXAttributeForClass()>
    Public Property Width As Decimal?
  End Class


  ''' <summary>
  ''' This class has no DataContract attribute, so it is serialized through the Names list as a
  ''' plain type with its public properties.
  ''' </summary>
  Public Class SpreadsheetNameDTO
    <IgnoreCompare()>
    Public Property SpreadSheetID As Decimal
    Public Property Name As String
    Public Property Value As String
  End Class

End Namespace
