' Exposes a contact's data by wrapping a ContactFullDTO behind the IContact interface. Every
' getter reads straight from that DTO. Every setter writes the DTO field and then calls
' CommitChanges, which hands the whole object to InstanceAPI.SaveContact, so each assignment is
' saved on its own. Properties without setters never reach that save path. Attributes are fetched
' lazily by contact ID when the DTO holds none, stored back into the DTO, and returned as wrapper
' objects.
Imports RnD.Common
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.API
Imports RnD.Utilities

Namespace Model
    Public Class Contact
        Inherits CustomizationObject(Of ContactFullDTO, RndvContact)
        Implements IContact

#Region "Constructors"

        ''' <summary>
        ''' Takes neither a DTO nor an API, so nothing in this constructor supplies the data that
        ''' the properties read through DTO.
        ''' </summary>
        Friend Sub New()
            'Must only be called from within 'InstanceAPI'
        End Sub

        ''' <summary>
        ''' Passes the DTO and API to the base class; the properties below read that data back
        ''' through InternalDTO.
        ''' </summary>
        Public Sub New(aContactDTO As ContactFullDTO, aApi As IAPI)
            MyBase.New(aContactDTO, aApi)
        End Sub

#End Region

#Region "Properties"

        'Add new properties here! Or in partial classes

#Region " Properties From DTO "

        ''' <summary>
        ''' Typed view of the base's InternalDTO, so every property here reads and writes that one
        ''' object.
        ''' </summary>
        Private ReadOnly Property DTO As ContactFullDTO
            Get
                Return InternalDTO
            End Get
        End Property


        Public Property ID() As Decimal Implements IContact.ID
            Get
                Return DTO.ID
            End Get
            Set(ByVal value As Decimal)
                ' Attributes fetches by DTO.ID when its list is empty, so changing the ID also
                ' changes which attributes a later read loads.
                DTO.ID = value
                CommitChanges()
            End Set
        End Property

        ''' <summary>
        ''' Has no setter, so it never triggers CommitChanges and cannot be changed through this
        ''' class.
        ''' </summary>
        Public ReadOnly Property IsActive() As Enums.NullableBool Implements IContact.IsActive
            Get
                Return DTO.Active
            End Get
        End Property

        Public Property FirstName() As String Implements IContact.FirstName
            Get
                Return DTO.FirstName
            End Get
            Set(ByVal value As String)
                DTO.FirstName = value
                CommitChanges()
            End Set
        End Property

        Public Property MiddleName() As String Implements IContact.MiddleName
            Get
                Return DTO.MiddleName
            End Get
            Set(ByVal value As String)
                DTO.MiddleName = value
                CommitChanges()
            End Set
        End Property

        Public Property LastName() As String Implements IContact.LastName
            Get
                Return DTO.LastName
            End Get
            Set(ByVal value As String)
                DTO.LastName = value
                CommitChanges()
            End Set
        End Property

        Public ReadOnly Property FullName() As String Implements IContact.FullName
            Get
                ' Returns whatever DTO.FullName holds; setting FirstName, MiddleName or LastName
                ' here does not recompute it.
                Return DTO.FullName
            End Get
        End Property


        Public Property PrimaryEmail() As String Implements IContact.PrimaryEmail
            Get
                Return DTO.PrimaryEmail
            End Get
            Set(ByVal value As String)
                DTO.PrimaryEmail = value
                CommitChanges()
            End Set
        End Property

        Public Property Title() As String Implements IContact.Title
            Get
                Return DTO.Title
            End Get
            Set(ByVal value As String)
                DTO.Title = value
                CommitChanges()
            End Set
        End Property

        Public Property FunctionName() As String Implements IContact.FunctionName
            Get
                Return DTO.FunctionName
            End Get
            Set(ByVal value As String)
                DTO.FunctionName = value
                CommitChanges()
            End Set
        End Property

        ''' <summary>
        ''' Nothing is a valid value; it is stored in the DTO and passed to SaveContact as is.
        ''' </summary>
        Public Property Company() As Nullable(Of Decimal) Implements IContact.Company
            Get
                Return DTO.Company
            End Get
            Set(ByVal value As Nullable(Of Decimal))
                DTO.Company = value
                CommitChanges()
            End Set
        End Property

        Public Property PhoneNumber() As String Implements IContact.PhoneNumber
            Get
                Return DTO.PhoneNumber
            End Get
            Set(ByVal value As String)
                DTO.PhoneNumber = value
                CommitChanges()
            End Set
        End Property

        Public Property ApplicationUser() As Enums.NullableBool Implements IContact.ApplicationUser
            Get
                Return DTO.ApplicationUser
            End Get
            Set(ByVal value As Enums.NullableBool)
                DTO.ApplicationUser = value
                CommitChanges()
            End Set
        End Property

        Public ReadOnly Property LogHistory() As Enums.NullableBool Implements IContact.LogHistory
            Get
                Return DTO.LogHistory
            End Get
        End Property

        Public ReadOnly Property AllowModify() As Enums.AllowModify Implements IContact.AllowModify
            Get
                Return DTO.AllowModify
            End Get
        End Property

        Public Property Status() As Nullable(Of Decimal) Implements IContact.Status
            Get
                Return DTO.Status
            End Get
            Set(ByVal value As Nullable(Of Decimal))
                DTO.Status = value
                CommitChanges()
            End Set
        End Property

        Public ReadOnly Property LifeCycle() As Nullable(Of Decimal) Implements IContact.LifeCycle
            Get
                Return DTO.LifeCycle
            End Get
        End Property


        Public ReadOnly Property LifeCycleVersion() As Nullable(Of Decimal) Implements IContact.LifeCycleVersion
            Get
                Return DTO.LifeCycleVersion
            End Get
        End Property

        Public ReadOnly Property Attributes() As IReadOnlyCollection(Of IAttribute) Implements IContact.Attributes
            Get
                ' A null list and an empty list both trigger a fetch, so a contact that truly has
                ' no attributes is queried again on every read.
                If DTO.Attributes Is Nothing OrElse Not DTO.Attributes.Any Then
                    DTO.Attributes = InstanceAPI.BusinessObjectFactory.ContactAttributes.GetAttributes(DTO.ID)
                    ' UpdateCopy is called rather than CommitChanges, so loading attributes does
                    ' not go through SaveContact.
                    UpdateCopy(DTO)
                End If

                ' The wrappers are built from the DTO's list, with the API and this contact passed
                ' along and RndvContactAu as the entity type.
                Return WrapperConverter.GetAttributes(Of RndvContactAu)(DTO.Attributes, API, Me)
            End Get
        End Property

#End Region

#End Region

#Region "Functions"

        'Some functions simple overrides some are completely new!
#Region " Commit Changes "
        ''' <summary>
        ''' Every setter ends here, so each assignment is one full save; setting FirstName,
        ''' MiddleName and LastName in turn calls SaveContact three times.
        ''' </summary>
        Friend Overrides Sub CommitChanges()
            InstanceAPI.SaveContact(Me)
        End Sub
#End Region

#End Region
    End Class
End Namespace
