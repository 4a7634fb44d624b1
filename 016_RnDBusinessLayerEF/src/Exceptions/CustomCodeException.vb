' Serializable exception that adds no state of its own, so each constructor hands its arguments
' straight to Exception. The public constructor that takes serialization data is the one used to
' restore an instance when serialized data is read back.
Imports System.Runtime.Serialization

Namespace Exceptions
    <Serializable>
    Public Class CustomCodeException
        Inherits Exception

        Public Sub New()
            MyBase.New()
        End Sub


        Public Sub New(aMessage As String)
            MyBase.New(aMessage)
        End Sub

        Public Sub New(aMessage As String, aInnerException As Exception)
            MyBase.New(aMessage, aInnerException)
        End Sub

        Public Sub New(aSerializationInfo As SerializationInfo, aStreamingContext As StreamingContext)
            MyBase.New(aSerializationInfo, aStreamingContext)
        End Sub
    End Class

End Namespace
