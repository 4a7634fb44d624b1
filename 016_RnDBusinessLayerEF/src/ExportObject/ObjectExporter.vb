Imports System.IO
Imports System.Reflection
Imports System.Xml.Serialization
Imports Newtonsoft.Json
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.ExportObject
Imports RnD.Common.Interfaces
Imports RnD.Model.EF

Namespace ExportObject
    ''' <summary>
    ''' Writes a DTO with the export details (database, user, date, time zone, data language and
    ''' object type) as XML or JSON. Nested DTOs and lists of DTOs are written as nested data.
    ''' </summary>
    Public Class ObjectExporter
        Inherits SessionObject
        Implements IObjectExporter

        ''' <summary>
        ''' Friend, so instances are created only inside this assembly; the session passed here
        ''' supplies the connection name, user, time zone and language that GetObjectData reads.
        ''' </summary>
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Both export methods take the same ObjectData from GetObjectData and differ only in the
        ''' serializer, so a new export field is added once there.
        ''' </summary>
        Public Function ExportObjectToXml(aDto As IBaseDTO) As String Implements IObjectExporter.ExportObjectToXml
            ' Invariant culture keeps the written text independent of the user's locale.
            Using lWriter As New StringWriter(Globalization.CultureInfo.InvariantCulture)
                Call New XmlSerializer(GetType(ObjectData)).Serialize(lWriter, GetObjectData(aDto))
                Return lWriter.ToString()
            End Using
        End Function

        Public Function ExportObjectToJson(aDto As IBaseDTO) As String Implements IObjectExporter.ExportObjectToJson
            ' The JSON output is indented, and SimpleJsonConverter is passed as the one extra
            ' converter.
            Return JsonConvert.SerializeObject(GetObjectData(aDto), Formatting.Indented, New SimpleJsonConverter())
        End Function

        Private Function GetObjectData(aDto As IBaseDTO) As ObjectData
            ' ExportDate is UTC in the round-trip "o" format, so its offset is written as +00:00.
            ' TimeZone is Nothing when Session.TimeZoneId is Nothing. ObjectType is the runtime
            ' type name without its namespace.
            Return New ObjectData With {
                .PropertyList = New PropertyList With {
                    .Database = Session.ConnectionName,
                    .User = Session.User.Username,
                    .ExportDate = DateTimeOffset.UtcNow.ToString("o", Globalization.CultureInfo.InvariantCulture),
                    .TimeZone = Session.TimeZoneId?.Value,
                    .DataLanguage = Session.LanguageId.ToString(Globalization.CultureInfo.InvariantCulture),
                    .ObjectType = aDto.GetType().Name},
                .Data = ToDataObject(aDto)}
        End Function

        ''' <summary>
        ''' One entry per readable public property; DTO values become nested data objects and
        ''' enumerations of DTOs become lists of them.
        ''' </summary>
        Private Shared Function ToDataObject(aDto As Object) As DynamicDataObject
            Dim lData As New DynamicDataObject()
            ' Indexers are skipped because GetValue would need index arguments for them. Static
            ' and non-public properties are not listed.
            For Each lProperty In aDto.GetType().GetProperties(BindingFlags.Public Or BindingFlags.Instance).Where(Function(x) x.CanRead AndAlso x.GetIndexParameters().Length = 0)
                Dim lValue = lProperty.GetValue(aDto)
                If TypeOf lValue Is IBaseDTO Then
                    lValue = ToDataObject(lValue)
                ElseIf TypeOf lValue Is IEnumerable AndAlso Not TypeOf lValue Is String Then
                    Dim lItems = DirectCast(lValue, IEnumerable).Cast(Of Object)().ToList()
                    ' If even one item is a DTO, every item goes through ToDataObject. Otherwise
                    ' the original value stays, so a list of numbers or an empty list is stored
                    ' unchanged.
                    If lItems.Any(Function(x) TypeOf x Is IBaseDTO) Then
                        lValue = lItems.Select(Function(x) ToDataObject(x)).ToList()
                    End If
                End If
                lData.SetData(lProperty.Name, lValue)
            Next
            Return lData
        End Function

    End Class
End Namespace
