Imports System.IO
Imports System.Runtime.Serialization
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports RnD.Common
Imports RnD.Common.Enums

Namespace ExportObject

    ''' <summary>
    ''' Pairs the export details with the exported values, so both are written together.
    ''' </summary>
    Public Class ObjectData
        ''' <exclude />
        Public Property PropertyList As PropertyList
        ''' <exclude />
        Public Property Data As DynamicDataObject
    End Class

    ''' <summary>
    ''' All details are plain strings; formatting dates and time zones is up to the caller.
    ''' </summary>
    Public Class PropertyList
        ''' <exclude />
        Public Property Database As String
        ''' <exclude />
        Public Property User As String
        ''' <exclude />
        Public Property ExportDate As String
        ''' <exclude />
        Public Property TimeZone As String
        ''' <exclude />
        Public Property DataLanguage As String
        ''' <exclude />
        Public Property ObjectType As String
    End Class

    ''' <summary>
    ''' Property bag whose keys become XML element names and serialization entry names. It can only
    ''' be written as XML, not read back.
    ''' </summary>
    <Serializable>
    Public Class DynamicDataObject
        Implements ISerializable
        Implements IXmlSerializable

        ''' <summary>
        ''' Keys must be valid XML element names, since WriteXml uses them directly.
        ''' </summary>
        Private _values As IDictionary(Of String, Object)

        Public Sub New()
            _values = New Dictionary(Of String, Object)()
        End Sub

        ''' <exclude />
        Public Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) _
            Implements ISerializable.GetObjectData
            For Each prop As KeyValuePair(Of String, Object) In _values
                info.AddValue(prop.Key, prop.Value)
            Next
        End Sub

        ''' <exclude />
        Public Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
            Return Nothing
        End Function

        ''' <exclude />
        Public Sub ReadXml(ByVal reader As XmlReader) Implements IXmlSerializable.ReadXml
            Throw New NotImplementedException()
        End Sub

        ''' <exclude />
        Public Sub WriteXml(ByVal writer As XmlWriter) Implements IXmlSerializable.WriteXml
            For Each prop As KeyValuePair(Of String, Object) In _values
                ' Generic lists of IXmlSerializable items. For example, a list of two
                ' DynamicDataObject values under "Items" becomes
                ' <Items><Data>…</Data><Data>…</Data></Items>. Only the first generic argument is
                ' checked.
                If prop.Value IsNot Nothing AndAlso GetType(IEnumerable).IsAssignableFrom(prop.Value.GetType) AndAlso
                        prop.Value.GetType.GetGenericArguments.Length > 0 AndAlso
                        GetType(IXmlSerializable).IsAssignableFrom(prop.Value.GetType.GetGenericArguments(0))
                    writer.WriteStartElement(prop.Key)
                    ' The value must also implement IList, or this cast throws.
                    For Each item As IXmlSerializable In DirectCast(prop.Value, IList)
                        writer.WriteStartElement("Data")
                        item.WriteXml(writer)
                        writer.WriteEndElement()
                    Next
                    writer.WriteEndElement()
                ElseIf prop.Value IsNot Nothing AndAlso GetType(DynamicDataObject).IsAssignableFrom(prop.Value.GetType)
                    Dim item As DynamicDataObject = DirectCast(prop.Value, DynamicDataObject)
                    writer.WriteStartElement(prop.Key)
                    item.WriteXml(writer)
                    writer.WriteEndElement()
                Else
                    If prop.Value IsNot Nothing
                        Dim propVal as string = prop.Value.ToString()
                        ' NotSet is never written; it goes out as NotAvailable.
                        If TypeOf prop.Value Is NullableBool andalso CInt(prop.Value) = NullableBool.Undefined
                            propVal = NullableBool.Undefined.ToString()
                        End If
                        ' Other values use ToString, so numbers and dates follow the current
                        ' culture's format.
                        writer.WriteElementString(prop.Key, propVal)
                    Else
                        ' the previous approach was not consistent with the deserialization implementation
                        ' when the patch package is saved then the WriteXML method is called
                        ' but if it is read from the file - then ReadXml is triggered (it is not implemented)

                        ' when an item has to be deleted from the patch, ToBeDeleted property is set to true and it is 
                        ' an obligatory propety in the WriteXML implementation (if prop.Key <> "ToBeDeleted" then )
                        ' therefore ToBeDeleted is always written as null, but never read

                        writer.WriteElementString(prop.Key, "")
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Adds the key, or replaces its value if present, so the last value set wins.
        ''' </summary>
        Public Sub SetData(aPropName as string, aPropValue as object)
            _values(aPropName) = aPropValue
        End Sub
    End Class
End Namespace
