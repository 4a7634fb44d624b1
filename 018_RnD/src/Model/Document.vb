' Exposes a document record held in a DocumentDTO as an IDocument, with lifecycle data for
' ICustomizationObjectWithLifeCycle. Every property reads or writes a field of the base class's
' InternalDTO, so the DTO is the only storage this class uses. Setters write only when the new
' value differs and then raise NotifyPropertyChanged. Attribute and access-right collections are
' wrapped from the DTO lists on each read. CommitChanges hands the whole object to
' InstanceAPI.SaveDocument.
Imports RnD.Model.Interfaces

Namespace Model
''' <summary>
''' Declared Friend, so only code in this assembly can create it; code outside reaches it through
''' IDocument.
''' </summary>
Friend Class Document
    Inherits CustomizationObject(Of BusinessLayer.Interfaces.Model.DocumentDTO, EF.RndvDc)
    Implements IDocument
    Implements ICustomizationObjectWithLifeCycle

    ' Internally to be set when Document expanded into Data Bound functional Position
    Private mParentInstance As IStandardCustomizationObject

    ''' <summary>
    ''' The base constructor runs first with the DTO and API, then the parent is stored as given,
    ''' including Nothing.
    ''' </summary>
    Public Sub New(aDocumentDTO As BusinessLayer.Interfaces.Model.DocumentDTO, aApi As RnD.API.IAPI, aParentInstance As IStandardCustomizationObject)
        MyBase.New(aDocumentDTO, aApi)
        mParentInstance = aParentInstance
    End Sub

    ''' <summary>
    ''' Leaves mParentInstance as Nothing.
    ''' </summary>
    Public Sub New(aDocumentDTO As BusinessLayer.Interfaces.Model.DocumentDTO, aApi As RnD.API.IAPI)
        MyBase.New(aDocumentDTO, aApi)
    End Sub

    ''' <summary>
    ''' ID, Version and Status have no setter, so this class only reports what the DTO already
    ''' holds.
    ''' </summary>
    Public ReadOnly Property ID As Decimal? Implements IDocument.ID
        Get
            Return InternalDTO.ID
        End Get
    End Property

    Public ReadOnly Property Version As Decimal? Implements IDocument.Version
        Get
            Return InternalDTO.Version
        End Get
    End Property

    Public ReadOnly Property Status As Decimal? Implements IDocument.Status
        Get
            Return InternalDTO.Status
        End Get
    End Property

    Public ReadOnly Property StatusDescription As String Implements IDocument.StatusDescription
        Get
            Return InternalDTO.StatusDescription
        End Get
    End Property

    Public ReadOnly Property LifeCycleDescription As String Implements IDocument.LifeCycleDescription
        Get
            Return InternalDTO.LifeCycleDescription
        End Get
    End Property

    Public ReadOnly Property LifeCycle As Decimal? Implements ICustomizationObjectWithLifeCycle.LifeCycle
        Get
            Return InternalDTO.LifeCycle
        End Get
    End Property

    Public ReadOnly Property LifeCycleVersion As Decimal? Implements ICustomizationObjectWithLifeCycle.LifeCycleVersion
        Get
            Return InternalDTO.LifeCycleVersion
        End Get
    End Property

    ''' <summary>
    ''' Object.Equals treats two Nothing values as equal. DateTimeOffset equality compares the UTC
    ''' instant, so setting 10:00 +02:00 over a stored 08:00 +00:00 counts as no change: the old
    ''' offset is kept and no event is raised.
    ''' </summary>
    Public Property EffectiveFrom As DateTimeOffset? Implements IDocument.EffectiveFrom
        Get
            Return InternalDTO.EffectiveFrom
        End Get
        Set(value As DateTimeOffset?)
            If Not Object.Equals(value, InternalDTO.EffectiveFrom) Then
                InternalDTO.EffectiveFrom = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property EffectiveTill As DateTimeOffset? Implements IDocument.EffectiveTill
        Get
            Return InternalDTO.EffectiveTill
        End Get
        Set(value As DateTimeOffset?)
            If Not Object.Equals(value, InternalDTO.EffectiveTill) Then
                InternalDTO.EffectiveTill = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property Description As String Implements IDocument.Description
        Get
            Return InternalDTO.Description
        End Get
        Set(value As String)
            ' String.Compare is case-sensitive and culture-aware, and Nothing equals only Nothing.
            ' So replacing Nothing with an empty string is a change that raises the event, and so
            ' is changing "abc" to "ABC".
            If String.Compare(value, InternalDTO.Description) <> 0 Then
                InternalDTO.Description = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Uses the same Object.Equals test as EffectiveFrom, so a value that differs only in offset
    ''' for the same instant is ignored.
    ''' </summary>
    Public Property CreationDate As DateTimeOffset? Implements IDocument.CreationDate
        Get
            Return InternalDTO.CreationDate
        End Get
        Set(value As DateTimeOffset?)
            If Not Object.Equals(value, InternalDTO.CreationDate) Then
                InternalDTO.CreationDate = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property CreatedBy As Decimal? Implements IDocument.CreatedBy
        Get
            Return InternalDTO.CreatedBy
        End Get
        Set(value As Decimal?)
            ' The change test uses the IsEqualTo extension instead of Object.Equals. The DTO is
            ' written and the change announced only when that test reports a difference.
            If Not value.IsEqualTo(InternalDTO.CreatedBy) Then
                InternalDTO.CreatedBy = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The user name has no setter here, so assigning CreatedBy does not update it; it stays
    ''' whatever the DTO holds.
    ''' </summary>
    Public ReadOnly Property CreatedByUsername As String Implements IDocument.CreatedByUsername
        Get
            Return InternalDTO.CreatedByUsername
        End Get
    End Property

    Public Property FileTypeId As Decimal? Implements IDocument.FileTypeId
        Get
            Return InternalDTO.FileTypeId
        End Get
        Set(value As Decimal?)
            If Not value.IsEqualTo(InternalDTO.FileTypeId) Then
                InternalDTO.FileTypeId = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property DocumentTypeId As Decimal? Implements IDocument.DocumentTypeId
        Get
            Return InternalDTO.DocumentTypeId
        End Get
        Set(value As Decimal?)
            If Not value.IsEqualTo(InternalDTO.DocumentTypeId) Then
                InternalDTO.DocumentTypeId = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The property named LasModified reads and writes the DTO's LastModified field. Its name must
    ''' stay as IDocument declares it.
    ''' </summary>
    Public Property LasModified As DateTimeOffset? Implements IDocument.LasModified
        Get
            Return InternalDTO.LastModified
        End Get
        Set(value As DateTimeOffset?)
            If Not Object.Equals(value, InternalDTO.LastModified) Then
                InternalDTO.LastModified = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property ToolTip As String Implements IDocument.ToolTip
        Get
            Return InternalDTO.ToolTip
        End Get
        Set(value As String)
            If String.Compare(value, InternalDTO.ToolTip) <> 0 Then
                InternalDTO.ToolTip = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property Url As String Implements IDocument.Url
        Get
            Return InternalDTO.Url
        End Get
        Set(value As String)
            If String.Compare(value, InternalDTO.Url) <> 0 Then
                InternalDTO.Url = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the DTO's own array reference. Bytes edited in place through that
    ''' reference bypass the setter and raise no change notification.
    ''' </summary>
    Public Property Data As Byte() Implements IDocument.Data
        Get
            Return MyBase.InternalDTO.Data
        End Get
        Set(value As Byte())
            ' The comparison goes through the IsEqualTo extension on the array, not through
            ' String.Compare or Object.Equals like the other setters.
            If Not value.IsEqualTo(MyBase.InternalDTO.Data) Then
                MyBase.InternalDTO.Data = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property DocumentClass As String Implements IDocument.DocumentClass
        Get
            Return InternalDTO.DocumentClass
        End Get
        Set(value As String)
            If String.Compare(value, InternalDTO.DocumentClass) <> 0 Then
                InternalDTO.DocumentClass = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property ShortDescription As String Implements IDocument.ShortDescription
        Get
            Return InternalDTO.ShortDescription
        End Get
        Set(value As String)
            If String.Compare(value, InternalDTO.ShortDescription) <> 0 Then
                InternalDTO.ShortDescription = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute) Implements IDocument.Attributes
        Get
            ' WrapperConverter is called on every read with Me as owner. Unlike Equipment, nothing
            ' is cached in this class.
            Return Utilities.WrapperConverter.GetAttributes(Of EF.RndvDcAu)(InternalDTO.Attributes, Me.API, Me)
        End Get
    End Property

    Public ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight) Implements IDocument.AccessRights
        Get
            ' Access rights are wrapped the same way, on each read with Me as owner, directly from
            ' the DTO list.
            Return Utilities.WrapperConverter.GetAccessRights(InternalDTO.AccessRights, Me.API, Me)
        End Get
    End Property

    ''' <summary>
    ''' AllowModify and IsActive are read-only and come straight from the DTO; IsActive reads the
    ''' DTO's Active field.
    ''' </summary>
    Public ReadOnly Property AllowModify As RnD.Common.Enums.AllowModify Implements IDocument.AllowModify
        Get
            Return InternalDTO.AllowModify
        End Get
    End Property

    Public ReadOnly Property IsActive As RnD.Common.Enums.NullableBool Implements IDocument.IsActive
        Get
            Return InternalDTO.Active
        End Get
    End Property

#Region " Private methods "

    ''' <summary>
    ''' Overrides the base persistence hook. Saving is delegated entirely to
    ''' InstanceAPI.SaveDocument with this object as argument, so no DTO handling happens here.
    ''' </summary>
    Friend Overrides Sub CommitChanges()
        InstanceAPI.SaveDocument(Me)
    End Sub

#End Region

End Class
End Namespace
