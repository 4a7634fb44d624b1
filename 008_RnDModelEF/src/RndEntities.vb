Imports RnD.Common.Enums
Imports RnD.Model.EF.Enums
Imports RnD.Model.EF.Attributes
''' <summary>
''' Access right row for one chapter node, keyed by the four parts SP, SP_VERSION, IC and ICNODE in
''' that order.
''' </summary>
Public Class RndvSpIcAc
    Inherits BaseEntity
    Implements RnD.Common.IEntity
    Implements RnD.Common.Interfaces.IAccessRightEntity

    ''' <summary>
    ''' The parent object for a spirit chapter
	''' </summary>
    <EntityKey(1)>
    Public Property SP As Decimal

    ''' <summary>
    ''' The version of the product to which this information pertains
	''' </summary>
    <EntityKey(2)>
    Public Property SP_VERSION As Decimal

    ''' <summary>
    ''' The parent object for spirit chapter pages
	''' </summary>
    <EntityKey(3)>
    Public Property IC As Decimal

    ''' <summary>
    ''' Fourth and last key part; the key order set by EntityKey must match across the chapter
    ''' records.
    ''' </summary>
    <EntityKey(4)>
    Public Property ICNODE As Decimal

    ''' <summary>
    ''' The User ID of who created reference information.
	''' </summary>
    Public Property UP As Decimal Implements RnD.Common.Interfaces.IAccessRightEntity.UP

    ''' <summary>
    ''' The date that reference information was created.
	''' </summary>
    Public Property US As Decimal Implements RnD.Common.Interfaces.IAccessRightEntity.US

    ''' <summary>
    ''' The only storage for the access right; AccessRight has no field of its own.
    ''' </summary>
    Private _AR_STR As String

    ''' <summary>
    ''' The access rights string.
	''' </summary>
    <Obsolete>
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            ' The setter is Protected, so outside code can change the value only through
            ' AccessRight.
            _AR_STR = value
        End Set
    End Property

    ' The AR column as the access right; AccessRight reads and writes it.
    Public Property AR As AccessRight
        Get
            Return AccessRight
        End Get
        Set(value As AccessRight)
            AccessRight = value
        End Set
    End Property
    ''' <summary>
    ''' The access rights.
	''' </summary>
    Public Property AccessRight As RnD.Common.Enums.AccessRight Implements RnD.Common.Interfaces.IAccessRightEntity.AccessRight
        Get
            ' Reads the stored string through ConvertAccessRight, so this property and AR_STR
            ' always reflect the same single value held in _AR_STR.
            Return AR_STR.ConvertAccessRight
        End Get
        Set(value As RnD.Common.Enums.AccessRight)
            ' Stores the enum's description text, not its number, so the column keeps the text
            ' form that ConvertAccessRight reads back.
            AR_STR = value.GetDescription
        End Set
    End Property

    ''' <summary>
    ''' Text form comes from RnDConnection.GetStringFunction, shared by all these records.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
''' <summary>
''' Per-field change detail with a six-part key, so one node can hold many rows per change
''' identifier AU and sequence AUSEQ.
''' </summary>
Public Class RndvSpIcAuHsDetails
    Inherits BaseEntity
    Implements RnD.Common.IEntity
    Implements RnD.Common.History.IExtendedAuditEntity

    ''' <summary>
    ''' The parent object for a spirit chapter
	''' </summary>
    <EntityKey(1)>
    Public Property SP As Decimal

    ''' <summary>
    ''' The version of the product to which this information pertains
	''' </summary>
    <EntityKey(2)>
    Public Property SP_VERSION As Decimal

    ''' <summary>
    ''' The parent object for spirit chapter pages
	''' </summary>
    <EntityKey(3)>
    Public Property IC As Decimal

    ''' <summary>
    ''' Fourth key part; AU and AUSEQ follow as the fifth and sixth.
    ''' </summary>
    <EntityKey(4)>
    Public Property ICNODE As Decimal

    ''' <summary>
    ''' The Reference Information Change Identifier (primary key).
	''' </summary>
    <EntityKey(5)>
    Public Property AU As Decimal

    ''' <summary>
    ''' The Change Sequence Number (primary key).
	''' </summary>
    <EntityKey(6)>
    Public Property AUSEQ As Decimal

    ''' <summary>
    ''' The Change Transaction Sequence Number.
	''' </summary>
    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ

    ''' <summary>
    ''' The Change Event Sequence Number.
	''' </summary>
    Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ

    ''' <summary>
    ''' Bracketed because Property is a Visual Basic keyword.
    ''' </summary>
    Public Property [PROPERTY] As String Implements RnD.Common.History.IExtendedAuditEntity.[Property]

    ''' <summary>
    ''' Old and new values are held as text whatever the type of the changed field.
    ''' </summary>
    Public Property OLD_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
''' <summary>
''' One history row per recorded change event for a chapter node, with who, what, when and why.
''' </summary>
Public Class RndvSpIcHs
    Inherits BaseEntity
    Implements RnD.Common.IEntity
    Implements RnD.Common.History.IStandardAuditEntity

    ''' <summary>
    ''' The parent object for a spirit chapter
	''' </summary>
    <EntityKey(1)>
    Public Property SP As Decimal

    ''' <summary>
    ''' The version of the product to which this information pertains
	''' </summary>
    <EntityKey(2)>
    Public Property SP_VERSION As Decimal

    ''' <summary>
    ''' The parent object for spirit chapter pages
	''' </summary>
    <EntityKey(3)>
    Public Property IC As Decimal

    <EntityKey(4)>
    Public Property ICNODE As Decimal

    ''' <summary>
    ''' The User ID of who made the change.
	''' </summary>
    Public Property WHO As Decimal Implements RnD.Common.History.IStandardAuditEntity.WHO

    ''' <summary>
    ''' The User Name of who made the change.
	''' </summary>
    Public Property WHO_DESCRIPTION As String Implements RnD.Common.History.IStandardAuditEntity.WHO_DESCRIPTION

    ''' <summary>
    ''' The change event identifier.
	''' </summary>
    Public Property WHAT As String Implements RnD.Common.History.IStandardAuditEntity.WHAT

    ''' <summary>
    ''' The change event. User friendly description.
	''' </summary>
    Public Property WHAT_DESCRIPTION As String Implements RnD.Common.History.IStandardAuditEntity.WHAT_DESCRIPTION

    ''' <summary>
    ''' The Created Date of change - (UTC Time)
    ''' </summary>
    ''' <remarks>Logged date is date/time at the server database.</remarks>
    Public Property LOGDATE As DateTimeOffset Implements RnD.Common.History.IStandardAuditEntity.LOGDATE

    ''' <summary>
    ''' The root cause of the change. User Supplied.
	''' </summary>
    Public Property WHY As String Implements RnD.Common.History.IStandardAuditEntity.WHY

    ''' <summary>
    ''' The Transaction Sequence.
	''' </summary>
    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ

    ''' <summary>
    ''' The Event Log.
	''' </summary>
    Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ

    ''' <summary>
    ''' The Audit trail detail.
	''' </summary>
    Public Property DETAILS As String Implements RnD.Common.History.IStandardAuditEntity.Details

    ''' <summary>
    ''' Nullable, unlike the other numeric columns, so a history row may carry no language.
    ''' </summary>
    Public Property LANG_ID As Decimal? Implements RnD.Common.History.IStandardAuditEntity.LANG_ID

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
''' <summary>
''' Per-field history detail keyed by the same four node parts only; TR_SEQ and EV_SEQ carry no
''' EntityKey.
''' </summary>
Public Class RndvSpIcHsDetails
    Inherits BaseEntity
    Implements RnD.Common.IEntity
    Implements RnD.Common.History.IExtendedAuditEntity

    ''' <summary>
    ''' The parent object for a spirit chapter
	''' </summary>
    <EntityKey(1)>
    Public Property SP As Decimal

    ''' <summary>
    ''' The version of the product to which this information pertains
	''' </summary>
    <EntityKey(2)>
    Public Property SP_VERSION As Decimal

    ''' <summary>
    ''' The parent object for spirit chapter pages
	''' </summary>
    <EntityKey(3)>
    Public Property IC As Decimal

    <EntityKey(4)>
    Public Property ICNODE As Decimal

    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ

    ''' <summary>
    ''' Bracketed because Property is a Visual Basic keyword.
    ''' </summary>
    Public Property [PROPERTY] As String Implements RnD.Common.History.IExtendedAuditEntity.[Property]

    Public Property OLD_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
''' <summary>
''' Access right row one level below the chapter node, adding IINODE as a fifth key part.
''' </summary>
Public Class RndvSpIiAc
    Inherits BaseEntity
    Implements RnD.Common.IEntity
    Implements RnD.Common.Interfaces.IAccessRightEntity

    ''' <summary>
    ''' The parent object for a spirit chapter
	''' </summary>
    <EntityKey(1)>
    Public Property SP As Decimal

    ''' <summary>
    ''' The version of the product to which this information pertains
	''' </summary>
    <EntityKey(2)>
    Public Property SP_VERSION As Decimal

    ''' <summary>
    ''' The parent object for spirit chapter pages
	''' </summary>
    <EntityKey(3)>
    Public Property IC As Decimal

    <EntityKey(4)>
    Public Property ICNODE As Decimal

    ''' <summary>
    ''' Fifth key part, which places this row under a node of RndvSpIi.
    ''' </summary>
    <EntityKey(5)>
    Public Property IINODE As Decimal

    ''' <summary>
    ''' The User ID of who created reference information.
	''' </summary>
    Public Property UP As Decimal Implements RnD.Common.Interfaces.IAccessRightEntity.UP

    ''' <summary>
    ''' The date that reference information was created.
	''' </summary>
    Public Property US As Decimal Implements RnD.Common.Interfaces.IAccessRightEntity.US

    Private _AR_STR As String

    ''' <summary>
    ''' The access rights string.
	''' </summary>
    <Obsolete>
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property

    ' The AR column as the access right; AccessRight reads and writes it.
    Public Property AR As AccessRight
        Get
            Return AccessRight
        End Get
        Set(value As AccessRight)
            AccessRight = value
        End Set
    End Property
    ''' <summary>
    ''' The access rights.
	''' </summary>
    Public Property AccessRight As RnD.Common.Enums.AccessRight Implements RnD.Common.Interfaces.IAccessRightEntity.AccessRight
        Get
            Return AR_STR.ConvertAccessRight
        End Get
        Set(value As RnD.Common.Enums.AccessRight)
            AR_STR = value.GetDescription
        End Set
    End Property

    ''' <summary>
    ''' Overridable so Entity Framework can override it in a proxy for lazy loading.
    ''' </summary>
    Public Overridable Property RndvSpIi As RndvSpIi

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
''' <summary>
''' Links one item node to a document version through DC and DC_VERSION, which are not part of the
''' key.
''' </summary>
Public Class RndvSpIiDc
    Inherits BaseEntity
    Implements RnD.Common.IEntity
    Implements RnD.Common.Interfaces.IDocumentEntity

    ''' <summary>
    ''' The parent object for a spirit chapter
	''' </summary>
    <EntityKey(1)>
    Public Property SP As Decimal

    ''' <summary>
    ''' The version of the product to which this information pertains
	''' </summary>
    <EntityKey(2)>
    Public Property SP_VERSION As Decimal

    ''' <summary>
    ''' The parent object for spirit chapter pages
	''' </summary>
    <EntityKey(3)>
    Public Property IC As Decimal

    <EntityKey(4)>
    Public Property ICNODE As Decimal

    <EntityKey(5)>
    Public Property IINODE As Decimal

    ''' <summary>
    ''' Document ID - foreign key to RNDDC.DC
	''' </summary>
    Public Property DC As Decimal Implements RnD.Common.Interfaces.IDocumentEntity.DC

    ''' <summary>
    ''' Document Version ID - foreign key to RNDDC.VR
	''' </summary>
    Public Property DC_VERSION As Decimal Implements RnD.Common.Interfaces.IDocumentEntity.DC_VERSION

    ''' <summary>
    ''' Overridable navigation properties let Entity Framework load the document and the item node
    ''' on first access.
    ''' </summary>
    Public Overridable Property RndvDc As RndvDc
    Public Overridable Property RndvSpIi As RndvSpIi

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
