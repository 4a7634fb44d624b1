' Turns event-detail lists of string-keyed pairs into XML text and back. The work goes through one
' shared XmlSerializer that is built once.
Imports System.IO
Imports System.Xml.Serialization
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Model
Imports RnD.Common.Utilities

Namespace Utilities
Public Class EventDetailsSerializer
  ''' <summary>
  ''' The extra types are needed because each Value is declared as Object. Without them, values
  ''' holding a TestPlanItemDTO list or an EntityAccessRightDTO could not be written or read back.
  ''' </summary>
  Private Shared ReadOnly sSerializer As XmlSerializer = New XmlSerializer(GetType(List(Of CustomKeyValuePair(Of String, Object))), New Type() {GetType(List(Of TestPlanItemDTO)), GetType(EntityAccessRightDTO)})

  ''' <summary>
  ''' The private constructor leaves only the shared methods.
  ''' </summary>
  Private Sub New()
  End Sub

  Public Overloads Shared Function Serialize(ByVal aEventDetails As List(Of CustomKeyValuePair(Of String, Object))) As String
    Using lWriter As New StringWriter()
      sSerializer.Serialize(lWriter, aEventDetails)

      Return lWriter.ToString()
    End Using
  End Function

  Public Overloads Shared Function Deserialize(ByVal aEventDetails As String) As List(Of CustomKeyValuePair(Of String, Object))
    Using lReader As New StringReader(aEventDetails)
      Return DirectCast(sSerializer.Deserialize(lReader), List(Of CustomKeyValuePair(Of String, Object)))
    End Using
  End Function
End Class
End Namespace
