' Holds a study's header fields and exposes them through IHasId and IDTOWithLifecycle. Shared code
' can then read the ID, lifecycle version and status without knowing the concrete type. The object
' type it reports is fixed to Study.
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces

Namespace Model
    Public Class StudyHeaderDTO
        Inherits HasComputedAllowModify
        Implements IDTOWithLifecycle
        Implements IHasId


        Public Property ID As Decimal? Implements IHasId.ID
        Public Property ShortDescription As String
        Public Property Protocol As Decimal?
        Public Property ProtocolShortDescription As String
        Public Property ProtocolVersion As Decimal?
        Public Property Description As String
        Public Property DescriptionDocument As String
        Public Property DescriptionDocumentVersion As Decimal?
        Public Property Responsible As Decimal?
        Public Property LabelFormat As String
        Public Property CreationDate As DateTimeOffset?
        Public Property CreatedBy As Decimal?
        Public Property CreatedByUsername As String
        Public Property ExecutionStartDate As DateTimeOffset?
        Public Property ExecutionEndDate As DateTimeOffset?
        Public Property TimeZero As DateTimeOffset?
        Public Property CurrentNumberOfSamples As Decimal?

        Public Property LastComment As String
        Public Property StudyClass As String

        Public Property LifeCycle As Decimal?
        Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion
        Public Property LifeCycleDescription As String

        Public Property LogHistory As NullableBool
        Public Property Active As NullableBool
        Public Property Status As Decimal? Implements IDTOWithLifecycle.Status
        Public Property StatusDescription As String

        ''' <summary>
        ''' The getter always returns ObjectType.Study and the setter discards its value, so no
        ''' assignment, including one made by a serializer, changes what is reported. Overloads
        ''' hides any same-signature base member only when the object is accessed through this type.
        ''' </summary>
        Public Overloads Property ObjectType As ObjectType
            Get
                Return ObjectType.Study
            End Get
            Set(value As ObjectType)
            End Set
        End Property

        Public Overloads Property AllowModify As AllowModify

        ''' <summary>
        ''' Returns ShortDescription, or an empty string when it is Nothing, because String.Format
        ''' writes nothing for a null argument.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("{0}", ShortDescription)
        End Function

    End Class
End Namespace
