Imports RnD.Common.Interfaces
Namespace ExportObject
    ''' <summary>
    ''' Accepts any IBaseDTO and returns the serialized form as a String, so the whole export is
    ''' held in memory.
    ''' </summary>
    Public Interface IObjectExporter

        ''' <summary>
        ''' Returns an XML string representation of a given Dto
        ''' </summary>
        Function ExportObjectToXml(aDto As IBaseDTO) As String

        ''' <summary>
        ''' Returns a JSON string representation of a given Dto
        ''' </summary>
        Function ExportObjectToJson(aDto As IBaseDTO) As String

    End Interface
End Namespace
