' Describes a stored document with a versioned identity and settable descriptive and audit fields.
' It references a file type and a document type, holds a URL and raw bytes, and offers read-only
' attribute and access-right collections.
Imports System.Collections.Generic
Imports RnD.Model.Interfaces


Namespace Model

    Public Interface IDocument
        Inherits IStandardCustomizationObject
        Inherits RnD.Model.Interfaces.ICustomizationObjectWithLifeCycle
        Inherits Model.BaseTypes.IHasAttributes

        ''' <summary>
        ''' ID and Version are read-only here, while most of the other members can be set.
        ''' </summary>
        ReadOnly Property ID() As Nullable(Of Decimal)
        ReadOnly Property Version() As Nullable(Of Decimal)
        ReadOnly Property StatusDescription() As String
        ReadOnly Property LifeCycleDescription() As String

        ''' <summary>
        ''' Both ends of the validity window are nullable, so either end may be open.
        ''' </summary>
        Property EffectiveFrom As Nullable(Of DateTimeOffset)
        Property EffectiveTill As Nullable(Of DateTimeOffset)
        Property Description() As String

        Property CreationDate() As Nullable(Of DateTimeOffset)
        ''' <summary>
        ''' CreatedBy is a settable nullable number, while CreatedByUsername is read-only.
        ''' </summary>
        Property CreatedBy() As Nullable(Of Decimal)

        ReadOnly Property CreatedByUsername() As String
        Property FileTypeId() As Nullable(Of Decimal)
        Property DocumentTypeId() As Nullable(Of Decimal)
        Property LasModified() As Nullable(Of DateTimeOffset)
        Property ToolTip() As String
        ''' <summary>
        ''' The interface lets a document carry a Url, content in Data, or both, and requires
        ''' neither.
        ''' </summary>
        Property Url() As String
        Property Data() As Byte()

        Property DocumentClass As String

        Property ShortDescription() As String
        ReadOnly Property Attributes() As IReadOnlyCollection(Of RnD.Model.IAttribute)

        ReadOnly Property AccessRights() As IReadOnlyCollection(Of RnD.Model.IAccessRight)

    End Interface

End Namespace
