' Describes spreadsheet cells for serialization by both DataContractSerializer and YAXLib. A
' SheetCellDTO holds formatting, the value and formula, four BorderStyleDTO edges and an optional
' SheetCellValidationDTO. Every data member except the cell index uses EmitDefaultValue False, so
' unset Nothing values are left out of data contract output. The spreadsheet, worksheet and row
' keys are marked YAXDontSerialize and have no DataMember, so neither serializer writes them.
' After deserialization they stay at 0 until the caller sets them.
Imports YAXLib
Imports System.Runtime.Serialization
Imports System.Xml.Serialization
Imports RnD.Common.Interfaces

Namespace Model.SpreadSheet

    ''' <summary>
    ''' YAXLib writes Size and Color as attributes of the border element rather than as child
    ''' elements.
    ''' </summary>
    <DataContractAttribute()>
    Public Class BorderStyleDTO
        <YAXAttributeForClass>
        <DataMember(EmitDefaultValue:=False)>
        Public Property Size As Decimal?
        <YAXAttributeForClass>
        <DataMember(EmitDefaultValue:=False)>
        Public Property Color As String

    End Class

    ''' <summary>
    ''' The four key properties have no DataMember in this data contract class, so they never
    ''' round-trip through serialization and must be filled in from context.
    ''' </summary>
    <DataContractAttribute()>
    Public Class SheetCellValidationDTO

#Region "Uniqueness"
        <YAXDontSerialize>
        Public Property SpreadSheetID As Decimal
        <YAXDontSerialize>
        Public Property WorkSheetID As Decimal
        <YAXDontSerialize>
        Public Property SheetRowID As Decimal
        <YAXDontSerialize>
        Public Property ID As Decimal
#End Region


#Region "Data"
        <DataMember(EmitDefaultValue:=False)>
        Public Property AllowNulls As Boolean?
        <DataMember(EmitDefaultValue:=False)>
        Public Property ComparerType As String
        <DataMember(EmitDefaultValue:=False)>
        Public Property DataType As String
        <DataMember(EmitDefaultValue:=False)>
        Public Property From As String
        <DataMember(EmitDefaultValue:=False)>
        Public Property MessageTemplate As String
        <DataMember(EmitDefaultValue:=False)>
        Public Property ShowButton As Boolean?
        <DataMember(EmitDefaultValue:=False)>
        Public Property TitleTemplate As String
        ''' <summary>
        ''' The brackets are needed because To and Type are Visual Basic keywords; the serialized
        ''' member names are still To and Type.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False)>
        Public Property [To] As String
        <DataMember(EmitDefaultValue:=False)>
        Public Property [Type] As String
#End Region

    End Class
    <DataContractAttribute()>
    Public Class SheetCellDTO
        Implements IBaseDTO


        ''' <summary>
        ''' The type name is computed once for the class, so TypeName returns the same
        ''' "SheetCellDTO" string for every instance.
        ''' </summary>
        Private Shared ReadOnly mTypeName As String = GetType(SheetCellDTO).Name

#Region "Uniqueness"
        <YAXDontSerialize>
        Public Property SpreadSheetID As Decimal
        <YAXDontSerialize>
        Public Property WorkSheetID As Decimal
        <YAXDontSerialize>
        Public Property SheetRowID As Decimal
        ''' <summary>
        ''' The cell's ID is serialized under the name Index, and by YAXLib as an attribute. Without
        ''' EmitDefaultValue False, an ID of 0 is still written.
        ''' </summary>
        <YAXAttributeForClass()>
        <DataMember(Name:="Index")>
        Public Property ID As Decimal

        ''' <summary>
        ''' Reads always return the class name, and the empty setter accepts any assigned value and
        ''' discards it.
        ''' </summary>
        Public Property TypeName As String Implements IBaseDTO.TypeName
            Get
                Return mTypeName
            End Get
            Set(value As String)

            End Set
        End Property


#End Region

#Region "Data"
        <DataMember(EmitDefaultValue:=False)>
        Public Property Background As String
        <DataMember(EmitDefaultValue:=False)>
        Public Property Bold As Boolean?
        <DataMember(EmitDefaultValue:=False)>
        Public Property BorderBottom As BorderStyleDTO
        <DataMember(EmitDefaultValue:=False)>
        Public Property BorderLeft As BorderStyleDTO
        <DataMember(EmitDefaultValue:=False)>
        Public Property BorderTop As BorderStyleDTO
        <DataMember(EmitDefaultValue:=False)>
        Public Property BorderRight As BorderStyleDTO
        <DataMember(EmitDefaultValue:=False)>
        Public Property Color As String
        <DataMember(EmitDefaultValue:=False)>
        Public Property Editor As String
        <DataMember(EmitDefaultValue:=False)>
        Public Property Enable As Boolean?
        <DataMember(EmitDefaultValue:=False)>
        Public Property FontFamily As String
        <DataMember(EmitDefaultValue:=False)>
        Public Property FontSize As Decimal?
        <DataMember(EmitDefaultValue:=False)>
        Public Property Format As String
        <DataMember(EmitDefaultValue:=False)>
        Public Property Formula As String
        <DataMember(EmitDefaultValue:=False)>
        Public Property Italic As Boolean?
        <DataMember(EmitDefaultValue:=False)>
        Public Property Link As String
        <DataMember(EmitDefaultValue:=False)>
        Public Property TextAlign As String
        <DataMember(EmitDefaultValue:=False)>
        Public Property Underline As Boolean?
        <DataMember(EmitDefaultValue:=False)>
        Public Property Value As String
        <DataMember(EmitDefaultValue:=False)>
        Public Property ValueF As Double?
        <DataMember(EmitDefaultValue:=False)>
        Public Property ValueR As Double?
        <DataMember(EmitDefaultValue:=False)>
        Public Property VerticalAlign As String
        <DataMember(EmitDefaultValue:=False)>
        Public Property Wrap As Boolean?
        ''' <summary>
        ''' The validation is nested inside the cell, and a cell without one produces no Validation
        ''' element in data contract output.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False)>
        Public Property Validation As SheetCellValidationDTO

#End Region

    End Class
End Namespace
