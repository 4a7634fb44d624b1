' Converts a list of PrimaryKey values to XML text and back. The work goes through one
' XmlSerializer that is built once and shared.
Imports System.IO
Imports System.Xml.Serialization
Imports RnD.Common.Model

Namespace Utilities
Public Class ObjectIdsSerializer
  Private Shared ReadOnly sSerializer As XmlSerializer = New XmlSerializer(GetType(List(Of PrimaryKey)))

  ''' <summary>
  ''' The private constructor leaves only the shared methods.
  ''' </summary>
  Private Sub New()
  End Sub

  Public Overloads Shared Function Serialize(ByVal aPrimaryKeys As List(Of PrimaryKey)) As String
    Using lWriter As New StringWriter()
      sSerializer.Serialize(lWriter, aPrimaryKeys)

      Return lWriter.ToString()
    End Using
  End Function

  Public Overloads Shared Function Deserialize(ByVal aObjectIds As String) As List(Of PrimaryKey)
    Using lReader As New StringReader(aObjectIds)
      ' Text that is not a valid serialized PrimaryKey list makes Deserialize throw
      ' InvalidOperationException.
      Return DirectCast(sSerializer.Deserialize(lReader), List(Of PrimaryKey))
    End Using
  End Function
End Class
End Namespace
