' Describes a document attached to a sample's parameter, keyed by sample, parameter group,
' parameter, their nodes and a version, and records who assigned it and when. It exposes its
' sample key through the IHasSample interface, and when serialized with YAXLib it uses the element
' name ParameterDocument.
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Interfaces
Imports YAXLib

Namespace Model

    <YAXSerializeAs("ParameterDocument")>
    Public Class ParameterDocumentDTO
        Inherits BaseDTO
        Implements Interfaces.IHasSample

        ''' <summary>
        ''' Backing field for SampleId; the property reads and writes it unchanged.
        ''' </summary>
        Private _Sample As Decimal?

        Public Property SampleId As Decimal? Implements Interfaces.IHasSample.SampleId
            Get
                Return _Sample
            End Get
            Set(value As Decimal?)
                _Sample = value
            End Set
        End Property

        Public Property ParameterGroup As Decimal?

        Public Property ParameterGroupNode As Decimal?

        Public Property Parameter As Decimal?

        Public Property ParameterNode As Decimal?

        Public Property Version As Decimal?

        Public Property DocumentId As Decimal?

        <MaxLength(255)>
        Public Property LastComment As String

        Public Property AssignDate As DateTimeOffset?

        Public Property AssignedBy As Decimal?

        <RnD.Common.Attributes.UserName>
        Public Property AssignedByUsername As String

        Public Property Document As DocumentDTO
    End Class
End Namespace
