' Holds data-transfer shapes for SCC enquiries: a header class with scalar enquiry fields, a full
' class that inherits every header field and adds attribute, info card, info field and access
' right collections, an empty EnquiryDTO, and a separate creation payload. The full and header
' classes form one chain, so code that accepts the header type also accepts a full record. YAXLib
' attributes tell XML deserialization which concrete List type to build for collections declared
' as interfaces or lists. The creation payload shares no base with the others, so its values must
' be copied across by hand.
Imports System
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.ComponentModel.DataAnnotations
Imports YAXLib
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.DTOs
Imports RnD.Common.Attributes

Namespace SCC.Model

    Public Class EnquiryFullDTO
        Inherits EnquiryHeaderDTO
        Implements IHasInfocardsAndAttributes

        Public Property Attributes As IEnumerable(Of AttributeDTO) Implements IHasAttributes.Attributes
        Public Property InfoCards As IEnumerable(Of InfoCardFullDTO) Implements IHasInfoCards.InfoCards
        ''' <summary>
        ''' Declared as IEnumerable, which a deserializer cannot instantiate, so YAXLib is told to
        ''' build a List(Of InfoFieldDTO) when reading XML.
        ''' </summary>
        <YAXDeserializeInto(GetType(List(Of InfoFieldDTO)))>
        Public Property InfoFields As IEnumerable(Of InfoFieldDTO)

        ''' <summary>
        ''' Each entry is written as its own AccessRight element and serialized recursively. On
        ''' reading, the entries are filled into a List(Of AccessRightDTO).
        ''' </summary>
        <YAXCollection(YAXLib.YAXCollectionSerializationTypes.Recursive, EachElementName:="AccessRight")>
        <YAXDeserializeInto(GetType(List(Of AccessRightDTO)))>
        <PreventCustomExport>
        Public Property AccessRights As List(Of AccessRightDTO)
    End Class
    Public Class EnquiryHeaderDTO
        Inherits HasComputedAllowModify
        Implements IHasId, IDTOWithLifecycle

        ''' <summary>
        ''' Nullable, so a header can exist without an ID value.
        ''' </summary>
        Public Property ID As System.Nullable(Of Decimal) Implements IHasId.ID

        Public Property Description As String

        Public Property SpecificationID As System.Nullable(Of Decimal)

        Public Property SpecificationVersion As System.Nullable(Of Decimal)

        Public Property FrameID As System.Nullable(Of Decimal)

        Public Property FrameVersion As System.Nullable(Of Decimal)

        Public Property FrameShortDescription As String

        Public Property CreatedBy As System.Nullable(Of Decimal)

        Public Property CreatedOn As System.Nullable(Of DateTimeOffset)

        Public Property Company As String

        Public Property AllowAnyInfoProfile As NullableBool

        ''' <summary>
        ''' Only LifecycleVersion and Status map onto IDTOWithLifecycle. LifeCycle on the next line
        ''' is a separate property outside that interface.
        ''' </summary>
        Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion
        Public Property LifeCycle As Decimal?

        Public Property Status As Decimal? Implements IDTOWithLifecycle.Status

        Public Property Active As NullableBool

        Public Property StatusStyle1 As String

        Public Property AllowModify As AllowModify

        Public Property StatusDescription As String

        ''' <summary>
        ''' The getter always returns SCC_Enquiry and the setter discards its value. An assignment,
        ''' such as one made during deserialization, therefore has no effect, and every instance
        ''' reports the same object type.
        ''' </summary>
        Public Property ObjectType As ObjectType
            Get
                Return ObjectType.SCC_Enquiry
            End Get
            Set(value As ObjectType)
            End Set
        End Property

    End Class


    '   CreateEnquiryDTO
    '      FrameNumber
    '      FrameVersion
    '      MaterialValue
    '      SpecificationDescription
    '      SpecificationID
    '      SpecificationVersion
    '      LifeCycle
    '      LifeCycleVersion
    '      EffectiveFrom
    '      EffectiveTill
    '      Active
    '      CompanyID
    '      Context
    '      ContextKey1
    '      ContextKey2
    '      ContextKey3
    '      ContextKey4
    '      ContextKey5
    '      ContextKeys

    ''' <summary>
    ''' basic DTO for SCC Enquiry
    ''' </summary>
    Public Class EnquiryDTO
    End Class

    ''' <summary>
    ''' Shares no base with EnquiryHeaderDTO. Fields such as FrameVersion, LifeCycle, Active and
    ''' CompanyID are strings here, while the header uses Decimal? or NullableBool, so they need
    ''' converting when copied.
    ''' </summary>
    Public Class CreateEnquiryDTO

        Public Property FrameNumber As String
        Public Property FrameVersion As String
        Public Property MaterialValue As String
        Public Property SpecificationDescription As String
        Public Property SpecificationID As Decimal
        Public Property SpecificationVersion As Decimal
        Public Property LifeCycle As String
        Public Property LifeCycleVersion As String
        ''' <summary>
        ''' EffectiveFrom and EffectiveTill are non-nullable Date values, so an unset one holds the
        ''' Date default rather than Nothing.
        ''' </summary>
        Public Property EffectiveFrom As Date
        Public Property EffectiveTill As Date
        Public Property Active As String
        Public Property CompanyID As String
        Public Property Context As Decimal
        Public Property ContextKey1 As String
        Public Property ContextKey2 As String
        Public Property ContextKey3 As String
        Public Property ContextKey4 As String
        Public Property ContextKey5 As String

        ''' <summary>
        ''' Held alongside the five single ContextKey strings. Nothing in this class keeps the two
        ''' in step.
        ''' </summary>
        Public Property ContextKeys As List(Of ContextKeyDTO)

    End Class

End Namespace
