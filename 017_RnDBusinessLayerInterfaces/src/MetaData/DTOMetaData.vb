' Builds a cached list of TypeMetaData for each concrete BaseDTO subclass found by reflection and
' offers lookups into it by object or by type. It also defines a key/value pair that is written to
' JSON as an object with one property. The list is filled lazily on the first read of MetaDatas
' from the assembly holding Model.SampleHeaderDTO, so whichever lookup runs first triggers that
' scan.
Imports Newtonsoft.Json
Imports RnD.Common.MetaData

Namespace MetaData
    Public Class DTOMetaData
        Inherits Global.RnD.Common.MetaData.TypeMetaData


        Private Shared Property mSyncLock As New Object()
        ''' <summary>
        ''' Stays Nothing until the first read of MetaDatas and is filled under mSyncLock.
        ''' </summary>
        Private Shared mMetaDatas As List(Of TypeMetaData) = Nothing

        Shared Property MetaDatas As List(Of TypeMetaData)
            Get
                If mMetaDatas Is Nothing Then
                    SyncLock mSyncLock
                        ' Checked again inside the lock so that two threads which both saw Nothing
                        ' do not both scan the assembly.
                        If mMetaDatas Is Nothing Then
                            mMetaDatas = LoadAll(GetType(Model.SampleHeaderDTO))
                        End If
                    End SyncLock
                End If
                Return mMetaDatas
            End Get
            Set(value As List(Of TypeMetaData))
            End Set
        End Property

        Public Shared Function LoadAll(ParamArray Types As System.Type()) As List(Of TypeMetaData)
            LoadAll = New List(Of TypeMetaData)
            For Each assembliesType In Types
                ' Scans every type in the assembly of each given type, so passing two types from
                ' one assembly adds that assembly's DTOs twice.
                Dim dtoTypes = System.Reflection.Assembly.GetAssembly(assembliesType).GetTypes().Where(Function(q) q.IsSubclassOf(GetType(Global.RnD.Common.Interfaces.BaseDTO))).ToList()
                For Each t In dtoTypes
                    ' Interfaces and generic types get no metadata entry.
                    If Not t.IsInterface AndAlso Not t.IsGenericType Then
                        LoadAll.Add(New TypeMetaData(t))
                    End If
                Next
            Next
        End Function


        Public Shared Function GetDtoMetaData(aEntity As Object) As TypeMetaData
            ' Matches the exact runtime type, not its base types, and returns Nothing when no DTO
            ' type matches.
            Return MetaDatas.FirstOrDefault(Function(i) i.Type = aEntity.GetType())
        End Function

        Public Shared Function GetDtoMetaDataByType(aType As System.Type) As TypeMetaData
            Return MetaDatas.FirstOrDefault(Function(i) i.Type = aType)
        End Function


    End Class

    <JsonConverter(GetType(CVPConverter))>
    Public Class CustomValuePair

        Public Key As String   'The explicit type is required in order to not break the deserialization. If we make it private and use a property, JSON.Net
        'is no longer able to deserialize CustomValuePair
        Public Value As Object
        Public Sub New(k As String, v As Object)
            Key = k
            Value = v
        End Sub

    End Class

    Public Class CVPConverter
        Inherits Newtonsoft.Json.JsonConverter



        Public Overrides Sub WriteJson(writer As Newtonsoft.Json.JsonWriter, value As Object, serializer As Newtonsoft.Json.JsonSerializer)
            Dim item As CustomValuePair = CType(value, CustomValuePair)
            ' With Key "Color" and Value "Red" this writes {"Color":"Red"}, so the key becomes the
            ' property name instead of a "Key" field.
            Dim jobj = New Newtonsoft.Json.Linq.JObject(
            New Newtonsoft.Json.Linq.JProperty(item.Key, item.Value)
            )


            jobj.WriteTo(writer, {})

        End Sub

        ''' <summary>
        ''' Json.NET does not call this because CanRead is False, so deserialisation falls back to
        ''' default handling of the public fields.
        ''' </summary>
        Public Overrides Function ReadJson(reader As Newtonsoft.Json.JsonReader, objectType As Type, existingValue As Object, serializer As Newtonsoft.Json.JsonSerializer) As Object
            Return Nothing
        End Function


        Public Overrides Function CanConvert(objectType As Type) As Boolean
            Return False
        End Function

        Public Overrides ReadOnly Property CanRead() As Boolean
            Get
                Return False
            End Get
        End Property


    End Class
End Namespace
