' Serializable exception with no fields of its own, so every constructor passes its arguments
' directly to Exception. The serialization constructor is Protected, so it is reached through
' deserialization or derived classes, not through ordinary callers.
Imports System.Runtime.Serialization

Namespace Exceptions
    <Serializable>
    Public Class InconsistencyException
        Inherits Exception

        Public Sub New()
            MyBase.New
        End Sub


        Public Sub New(aMessage As string)
            MyBase.New(aMessage)
        End Sub

        Public Sub New(aMessage As string, aInnerException As Exception)
            MyBase.New(aMessage, aInnerException)
        End Sub

        Protected Sub New(aSerializationInfo As SerializationInfo, aStreamingContext As StreamingContext)
            MyBase.New(aSerializationInfo, aStreamingContext)
        End Sub
    End Class
End Namespace
