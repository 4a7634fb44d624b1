' Creates, reads, lists and saves contact records through the shared session's Entity Framework
' context, converting between RndvContact entities and ContactFullDTO objects. Reads start in
' GetContact, which maps one entity into a DTO; GetFull builds on it by adding the account name
' and by asking lazily created helper objects for the image and attributes. Writes go through
' SubmitContact: it compares the new and old DTOs, inserts when no entity exists for the ID and
' otherwise updates only on differences, then hands user account, image and attributes to the
' helpers. A new contact's ID must come from CreateNewContact's sequence, because InsertContact
' rejects a zero ID.
Imports KellermanSoftware.CompareNetObjects
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.UserManagement
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Security

Namespace UserManagement
    ''' --------------------------------------------------------------------------------
    ''' Project	: RnD Core
    ''' Class	: UserManagement.Contact
    ''' 
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Handles every operation executed against a contact
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Partial Public Class Contact
        Inherits Base.BusinessObject
        Implements IContact


        ''' <summary>
        ''' Helper objects for the user account, company location, image and attributes; each is
        ''' created on first use by the matching property below with this object's Session, so their
        ''' work joins the same unit of work.
        ''' </summary>
        Private mContactUser As User
        Private mContactCompany As Location.Location
        Private mContactImage As ContactImage
        Private mContactAttributes As ContactAttributes



#Region "Constructor"
        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="aSession">The unit of work that is used to deal with transaction</param><remarks>
        ''' </remarks>
        ''' --------------------------------------------------------------------------------
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub
#End Region

#Region "Properties"
        Private ReadOnly Property ContactUser As User
            Get
                ' Lazy creation: the helper is built only when first needed, then reused for the
                ' lifetime of this object.
                If mContactUser Is Nothing Then
                    mContactUser = New User(Session)
                End If
                Return mContactUser
            End Get
        End Property

        Private ReadOnly Property ContactCompany As Location.Location
            Get
                If mContactCompany Is Nothing Then
                    mContactCompany = New Location.Location(Session)
                End If
                Return mContactCompany
            End Get
        End Property

        Private ReadOnly Property ContactImage As ContactImage
            Get
                If mContactImage Is Nothing Then
                    mContactImage = New ContactImage(Session)
                End If
                Return mContactImage
            End Get
        End Property

        Private ReadOnly Property Attributes As ContactAttributes
            Get
                If mContactAttributes Is Nothing Then
                    mContactAttributes = New ContactAttributes(Session)
                End If
                Return mContactAttributes
            End Get
        End Property
#End Region

#Region "Internal Methods"

        ''' <summary>
        ''' Get a Header DTO initialized with the info needed to create a new contact
        ''' </summary>
        ''' <returns>Header DTO initialized with the info needed to create a new contact</returns>
        Friend Function CreateNewContact() As ContactFullDTO Implements IContact.CreateNewContact
            ' First throws if no object definition exists for the contact type, so creating
            ' contacts depends on that configuration row.
            Dim lObjectDef = (From lDef In Session.Context.RndvObjects Where lDef.OBJECT = ObjectType.Contact).First
            ' The life cycle must be the definition's default and be marked active; its version is
            ' stamped on the new contact.
            Dim lActiveLifeCycle = (From lLifeCycle In Session.Context.RndvLc
                         Where (lLifeCycle.LC = lObjectDef.DEF_LC) And
                               lLifeCycle.ACTIVE = NullableBool.True).First
            ' The starting status comes from the configured initial user-management status; its
            ' Active and AllowModify flags are copied onto the DTO.
            Dim lStatus = (From lFlags In Session.Context.RndvSs
                           Where lFlags.SS = RnD.Common.Constant.DBConstants.INITIAL_USER_MANAGEMENT_STATUS).First

            Dim lContact As New ContactFullDTO
            ' The ID is reserved from the sequence now, so InsertContact accepts it, and
            ' SubmitContact later finds no entity with this ID and takes the insert path.
            lContact.ID = SequenceGenerator.GetSequence(Of RndvContact)()
            lContact.Active = lStatus.ACTIVE
            lContact.StatusAllowModify = lStatus.ALLOW_MODIFY
            lContact.Status = lStatus.SS
            lContact.LogHistory = lObjectDef.LOG_HS
            lContact.LifeCycle = lObjectDef.DEF_LC
            lContact.LifeCycleVersion = lActiveLifeCycle.VERSION
            ' New contacts start as non-application users; SubmitContact creates a user account
            ' only if the caller sets this to True and supplies an account name.
            lContact.ApplicationUser = RnD.Common.Enums.NullableBool.False
            lContact.Attributes = New List(Of AttributeDTO)

            Return lContact
        End Function

        '''<summary>
        ''' Get a flyweight instance of contact with a given id
        ''' </summary>
        ''' <param name="aContactId">The id of the contact</param>
        ''' <returns>The contact header dto</returns>
        Friend Function GetContact(aContactId As Decimal) As ContactFullDTO Implements IContact.GetContact
            ' SingleOrDefault throws if several rows share the ID; no row leads to the
            ' BusinessException below.
            Dim lContactEntity As RndvContact = (From lContact In Session.Context.RndvContact
                                                 Where lContact.CONTACT = aContactId).SingleOrDefault

            If lContactEntity Is Nothing Then
                Throw New BusinessException(String.Format("Contact with id '{0}' was not found!", aContactId))
            End If

            Dim lContactHeader As New ContactFullDTO
            ' GetFull adds the account name, image and attributes on top of this result.
            CustomMapper.Map(lContactEntity, lContactHeader)

            Return lContactHeader
        End Function

        ''' <summary>
        ''' Get a queriable that contains the headers of all the existing contacts in the system
        ''' </summary>
        ''' <returns>A queriable that contains the headers of all the existing contacts in the system</returns>
        Friend Function GetHeaders() As IQueryable(Of ContactFullDTO) Implements IContact.GetHeaders
            ' Navigation values fall back when the related row is missing: status, account and
            ' company descriptions become empty strings and StatusStyle1 becomes Nothing. ToList
            ' runs the query at once, so filters applied by callers to the returned queryable run
            ' in memory rather than in the database.
            Dim lHeaders = (From lContacts In Session.Context.RndvContact
                           Select New ContactFullDTO With
                            {
                                .Title = lContacts.TITLE,
                                .FirstName = lContacts.FIRST_NAME,
                                .MiddleName = lContacts.MIDDLE_NAME,
                                .LastName = lContacts.LAST_NAME,
                                .Company = lContacts.COMPANY,
                                .PhoneNumber = lContacts.PHONE_NUMBER,
                                .ApplicationUser = lContacts.APPLICATION_USER,
                                .ID = lContacts.CONTACT,
                                .FunctionName = lContacts.FUNCTION_NAME,
                                .StatusAllowModify = lContacts.ALLOW_MODIFY,
                                .LifeCycle = lContacts.LC,
                                .LifeCycleVersion = lContacts.LC_VERSION,
                                .Status = lContacts.SS,
                                .StatusStyle1 = If(lContacts.RndvSs IsNot Nothing, lContacts.RndvSs.SS_STYLE1, Nothing),
                                .StatusDescription = If(lContacts.RndvSs IsNot Nothing, lContacts.RndvSs.DESCRIPTION, String.Empty),
                                .Active = lContacts.ACTIVE,
                                .PrimaryEmail = lContacts.PRIMARY_EMAIL,
                                .AccountName = If(lContacts.RndvUs IsNot Nothing, lContacts.RndvUs.USERNAME, String.Empty),
                                .CompanyDescription = If(lContacts.RndvLo IsNot Nothing, lContacts.RndvLo.DESCRIPTION, String.Empty)
                            }
                    ).ToList.AsQueryable()
            Return lHeaders
        End Function

        ''' <summary>
        ''' Get the contact with the given id and its details
        ''' </summary>
        ''' <param name="aContactId">The id of the sought contact</param>
        ''' <returns>The contact with the given id and its details</returns>
        Friend Function GetFull(aContactId As Decimal) As ContactFullDTO Implements IContact.GetFull
            Dim lContact As ContactFullDTO = GetContact(aContactId)

            ' The user row shares its key with the contact ID; when none exists, AccountName keeps
            ' whatever GetContact mapped.
            Dim lUsername As RndvUs = (From lUs In Session.Context.RndvUs Where lUs.US = aContactId).SingleOrDefault
            If lUsername IsNot Nothing Then
                lContact.AccountName = lUsername.USERNAME
            End If

            ' Image and attributes are read by the helper objects using the same contact ID.
            lContact.Image = ContactImage.GetImageFull(aContactId)
            lContact.Attributes = Attributes.GetAttributes(aContactId)

            Return lContact
        End Function

        ''' <summary>
        ''' Save the given contact in the database
        ''' </summary>
        ''' <param name="aNewContact">The new instance of the contact</param>
        ''' <param name="aOldContact">The old instance of the contact</param>
        ''' <returns>The contact header dto</returns>
        Friend Function SubmitContact(aNewContact As ContactFullDTO,
                                      aOldContact As ContactFullDTO) As ContactFullDTO Implements IContact.SubmitContact

            ' The comparison is made before any write; its Differences decide whether an existing
            ' entity is updated at all.
            Dim lComparer As ComparisonResult = CompareObjectsUtils.GetObjectComparer(GetType(ContactFullDTO)).Compare(aNewContact, aOldContact)
            ' A missing entity means the contact has not been stored yet, which selects the insert
            ' path.
            Dim lInstance As RndvContact = Session.Context.RndvContact.FindFast(Session.Context, aNewContact.ID)

            If lInstance Is Nothing Then
                InsertContact(aNewContact)
                ' VB treats a Nothing string as equal to String.Empty, so an account name of
                ' Nothing also skips user creation; And evaluates both sides.
                If aNewContact.ApplicationUser = RnD.Common.Enums.NullableBool.True And aNewContact.AccountName <> String.Empty Then
                    ContactUser.SubmitContactUser(aNewContact)
                End If
            Else
                If lComparer.Differences.Any Then
                    UpdateContact(aNewContact, lInstance)
                End If

                ' The user is resubmitted whenever the account name or application flag changed,
                ' even if the comparer found no other differences. aOldContact is dereferenced
                ' here and below, so callers must pass it, even for a new contact.
                If aNewContact.AccountName <> aOldContact.AccountName Or
                   aNewContact.ApplicationUser <> aOldContact.ApplicationUser Then ContactUser.SubmitContactUser(aNewContact)
            End If

            ' The image is keyed by the contact, so its ID is forced to the contact's ID before it
            ' is saved.
            If aNewContact.Image IsNot Nothing Then
                aNewContact.Image.ID = aNewContact.ID
                ContactImage.SubmitContactImage(aNewContact.Image, aOldContact.Image)
            End If

            If CheckAndSetNestedProperty(aNewContact.Attributes, aOldContact.Attributes) Then
                If (aNewContact.Attributes Is Nothing) AndAlso (aOldContact.Attributes Is Nothing) Then
                    ' No changes in property Attributes
                Else
                    ' The entity is looked up again instead of reusing lInstance, which is still
                    ' Nothing when the insert path ran.
                    lInstance = Session.Context.RndvContact.FindFast(Session.Context, aNewContact.ID)
                    Attributes.Update(aNewContact.Attributes.ToList(),
                                      aOldContact.Attributes.ToList(),
                                      lInstance)
                End If
            End If

            Return aNewContact
        End Function

        ''' <summary>
        ''' Save the given contact of Application type in the database (attached to a user)
        ''' </summary>
        ''' <param name="aNewContact">The new instance of the contact</param>
        ''' <returns>The contact header dto</returns>
        Friend Function SubmitUserContact(aNewContact As ContactFullDTO,
                                          Optional aOldContact As ContactFullDTO = Nothing) As ContactFullDTO

            ' Unlike SubmitContact, this path handles only the contact row itself; no user
            ' account, image or attributes are touched.
            If aOldContact IsNot Nothing Then

                Dim lComparer As ComparisonResult = CompareObjectsUtils.GetObjectComparer(GetType(ContactFullDTO)).Compare(aNewContact, aOldContact)
                ' Without differences nothing is written, so unchanged contacts keep their
                ' previous WHAT marker.
                If lComparer.Differences.Any Then
                    Dim lInstance = Session.Context.RndvContact.FindFast(Session.Context, aNewContact.ID)
                    UpdateContact(aNewContact, lInstance)
                End If
            Else
                InsertContact(aNewContact)
            End If

            Return aNewContact
        End Function

        ''' <summary>
        ''' Updates contact - EF specific
        ''' </summary>
        ''' <param name="lContactFullDTO"></param>
        Public Sub UpdateContact(lContactFullDTO As ContactFullDTO) Implements IContact.UpdateContact
            ' Loads the entity by the DTO's ID and delegates the mapping to the private overload.
            Dim lRndvContact As RndvContact = Session.Context.RndvContact _
                    .Where(Function(x) x.CONTACT = lContactFullDTO.ID).FirstOrDefault()
            UpdateContact(lContactFullDTO, lRndvContact)
        End Sub

        Public Sub InsertContact(aNewContact As ContactFullDTO)
            ' Zero means no sequence value was assigned, for example a DTO not produced by
            ' CreateNewContact.
            If aNewContact.ID = Decimal.Zero Then
                Throw New Global.RnD.Common.Exceptions.BusinessException(GetTranslatedException("InvalidContactID"))
            End If

            Dim lRndvContact As New RndvContact
            CustomMapper.Map(aNewContact, lRndvContact)
            ' WHAT records the last action on the row; the audit helper fills its description from
            ' the same ContactCreated value.
            lRndvContact.WHAT = What.ContactCreated.ToString()
            lRndvContact.SetAuditWhatDescription(What.ContactCreated.ToString(), Session, Nothing, Nothing)

            ' The entity is only added to the context here; nothing in this method saves it.
            Session.Context.RndvContact.AddFast(Session.Context, lRndvContact)
        End Sub

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Maps the DTO onto the tracked entity and marks it as updated; the counterpart of
        ''' InsertContact for existing rows.
        ''' </summary>
        Private Sub UpdateContact(aNewContact As ContactFullDTO, ByRef aRndvContactInstance As RndvContact)
            CustomMapper.Map(aNewContact, aRndvContactInstance)
            aRndvContactInstance.WHAT = What.ContactUpdated.ToString()
        End Sub

#End Region

    End Class
End Namespace
