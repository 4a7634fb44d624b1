' Defines an Entity Framework entity tagged with the Status object type, along with its history
' table types, scalar columns and many navigation collections. The constructor turns history on
' and fills every collection with an empty HashSet, so the navigation properties are never Nothing
' on a new instance. NAME and DESCRIPTION take one of two paths. When the language delegate is
' set, they read the computed value and write through the delegate. Otherwise they read and write
' the main value. Flag-like values are stored as text in Obsolete string properties with protected
' setters and exposed through typed wrappers that convert in both directions. WHAT stops accepting
' changes once it holds the object-deleted marker.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes

''' <summary>
''' Links the entity to the Status object type and to the RndvSsHs and RndvSsHsDetails types, which
''' hold its history rows and details.
''' </summary>
<ObjectType(RnD.Common.Enums.ObjectType.Status, 66)>
<HistoryTable(GetType(RndvSsHs))>
<HistoryDetails(GetType(RndvSsHsDetails))>
Public Class RndvSs
    Inherits BaseEntity
    Implements IHasLanguageEntity, IHasDescriptions, IEntity, IAuditable, IHasAuditableEntity, IDeactivatableEntity, ITransferableEntityWithoutLifeCycle, IHasSequence, IAssignableToWorkspace, IApprovedStateEntity

    ''' <summary>
    ''' History is on by default for every new instance, and each collection starts empty so callers
    ''' can Add without a null check before Entity Framework loads or replaces them.
    ''' </summary>
    Public Sub New()
        Me.EnableHistory = True

        ' RndvLcTrs and RndvLcTrs1 both hold RndvLcTr items but are separate collections, so a
        ' transition added to one does not appear in the other.
        Me.RndvRts = New HashSet(Of RndvRt)
        Me.RndvLcTrs = New HashSet(Of RndvLcTr)
        Me.RndvLcTrs1 = New HashSet(Of RndvLcTr)
        Me.RndvScs = New HashSet(Of RndvSc)
        Me.RndvSt = New HashSet(Of RndvSt)
        Me.RndvScPg = New HashSet(Of RndvScPg)
        Me.RndvScPa = New HashSet(Of RndvScPa)
        Me.RndvScMe = New HashSet(Of RndvScMe)
        Me.RndvDc = New HashSet(Of RndvDc)
        Me.RndvRqIc = New HashSet(Of RndvRqIc)
        Me.RndvScIc = New HashSet(Of RndvScIc)
        Me.RndvIe = New HashSet(Of RndvIe)
        Me.RndvIp = New HashSet(Of RndvIp)
        Me.RndvMt = New HashSet(Of RndvMt)
        Me.RndvPp = New HashSet(Of RndvPp)
        Me.RndvPr = New HashSet(Of RndvPr)
        Me.RndvAu = New HashSet(Of RndvAu)
        Me.RndvPt = New HashSet(Of RndvPt)
        Me.RndvSd = New HashSet(Of RndvSd)
        Me.RndvUp = New HashSet(Of RndvUp)
        Me.RndvLo = New HashSet(Of RndvLo)
        Me.RndvLoType = New HashSet(Of RndvLoType)
        Me.RndvStype = New HashSet(Of RndvStype)
        Me.RndvSpApproval = New HashSet(Of RndvSpApproval)
        Me.RndvSpSsApproval = New HashSet(Of RndvSpSsApproval)
        Me.RndvWt = New HashSet(Of RndvWt)
        Me.RndvPlt = New HashSet(Of RndvPlt)
        Me.RndvWs = New HashSet(Of RndvWs)
        Me.RndvPl = New HashSet(Of RndvPl)
        Me.RndvUs = New HashSet(Of RndvUs)
        Me.RndvCy = New HashSet(Of RndvCy)
        Me.RndvEq = New HashSet(Of RndvEq)
        Me.RndvWp = New HashSet(Of RndvWp)
        ' RndvSsLang is the store behind LanguageView and AttachLanguageEntity, so it must exist
        ' before either is used.
        Me.RndvSsLang = New HashSet(Of RndvSsLang)
        Me.RndvWf = New HashSet(Of RndvWf)
        Me.RndvWfIc = New HashSet(Of RndvWfIc)
        Me.RndvSp = New HashSet(Of RndvSp)
        Me.RndvSpIc = New HashSet(Of RndvSpIc)
        Me.RndvWfTp = New HashSet(Of RndvWfTp)
        Me.RndvFr = New HashSet(Of RndvFr)
        Me.RndvLy = New HashSet(Of RndvLy)
        Me.RndvTk = New HashSet(Of RndvTk)
        Me.RndvAl = New HashSet(Of RndvAl)
        Me.RndvSyn = New HashSet(Of RndvSyn)
        Me.RndvGr = New HashSet(Of RndvGr)
        Me.RndvFn = New HashSet(Of RndvFn)
        Me.RndvComp = New HashSet(Of RndvComp)
        Me.RndvEnIc = New HashSet(Of RndvEnIc)
        Me.RndvReg = New HashSet(Of RndvReg)
        Me.RndvEn = New HashSet(Of RndvEn)
        Me.RndvContact = New HashSet(Of RndvContact)
        Me.RndvLc = New HashSet(Of RndvLc)
        Me.RndvCm = New HashSet(Of RndvCm)
        Me.RndvSch = New HashSet(Of RndvSch)
        Me.RndvEt = New HashSet(Of RndvEt)
        Me.RndvSchEvIc = New HashSet(Of RndvSchEvIc)
    End Sub

    ''' <summary>
    ''' NAME is not a stored column itself: it routes to NAME_COMPUTED or NAME_MAIN depending on
    ''' whether the language delegate is set.
    ''' </summary>
    <IgnoreTrack()>
    Public Overloads Property NAME As String
        Get
            ' With a delegate attached, the value shown is the computed one, not the main column.
            If (CType(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing) Then
                Return Me.NAME_COMPUTED
            Else
                Return Me.NAME_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank input is normalised, so "   " and "" are both stored as Nothing rather than as
            ' whitespace.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If (CType(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing) Then
                ' Single throws InvalidOperationException unless the metadata cache has exactly
                ' one localizable property named NAME for "RndvSs".
                DirectCast(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvSs").Single(Function(x) x.Name = "NAME"), value, Me)
            Else
                Me.NAME_MAIN = value
            End If

            ' NAME_COMPUTED is updated on both paths, so a later read with the delegate attached
            ' returns the value just set. Without a delegate, NAME_MAIN and NAME_COMPUTED end up
            ' equal.
            Me.NAME_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same routing and blank-to-Nothing rule as NAME, using the DESCRIPTION metadata
    ''' entry and the DESCRIPTION_COMPUTED and DESCRIPTION_MAIN properties.
    ''' </summary>
    Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
        Get
            If (CType(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing) Then
                Return Me.DESCRIPTION_COMPUTED
            Else
                Return Me.DESCRIPTION_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If (CType(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing) Then
                ' As with NAME, this throws if the cache does not hold exactly one DESCRIPTION
                ' entry for "RndvSs".
                DirectCast(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvSs").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
            Else
                Me.DESCRIPTION_MAIN = value
            End If

            Me.DESCRIPTION_COMPUTED = value
        End Set
    End Property

#Region "Row-based Language support"
    ''' <summary>
    ''' The delegate is private and reachable only through IHasLanguageEntity, and
    ''' IgnoreSerialization keeps it out of serialized output, so a deserialized instance starts on
    ''' the main-column path.
    ''' </summary>
    <IgnoreSerialization>
    Private Property AddLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' Each read builds a new list, so adding to or removing from the result does not change
    ''' RndvSsLang. Use AttachLanguageEntity to add a row.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return RndvSsLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    ''' <summary>
    ''' Intended to be used from "Add" instance method to attach the provided 
    ''' language entity to the LanguageView collection.
    ''' </summary>
    ''' <param name="aLangEntity">New language entity instance to be attached</param>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' A Nothing argument is ignored. DirectCast throws InvalidCastException if the entity is
        ' any ILanguageEntity other than RndvSsLang.
        If aLangEntity IsNot Nothing Then
            RndvSsLang.Add(DirectCast(aLangEntity, RndvSsLang))
        End If
    End Sub
#End Region

    ''' <summary>
    ''' SS is the first part of the entity key.
    ''' </summary>
    <EntityKey(1)>
    Public Property SS As Decimal

    ''' <summary>
    ''' The Obsolete properties below mirror stored columns. Their setters are protected, so outside
    ''' code changes them only through NAME, DESCRIPTION or the typed wrappers.
    ''' </summary>
    Private _NAME_COMPUTED As String
    <Obsolete>
    Public Property NAME_COMPUTED As String
        Get
            Return _NAME_COMPUTED
        End Get
        Protected Set(value As String)
            _NAME_COMPUTED = value
        End Set
    End Property

    Private _NAME_MAIN As String
    <Obsolete>
    Public Property NAME_MAIN As String
        Get
            Return _NAME_MAIN
        End Get
        Protected Set(value As String)
            _NAME_MAIN = value
        End Set
    End Property

    Private _DESCRIPTION_COMPUTED As String
    <Obsolete>
    Public Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property

    Private _DESCRIPTION_MAIN As String
    <Obsolete>
    Public Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property

    Public Property COLOR As Byte()

    Public Property SHORTCUT As Byte()

    ''' <summary>
    ''' SS_DESC and SHORT_DESC share the one field _SS_DESC, so setting either changes both.
    ''' </summary>
    Private _SS_DESC As String
    Public Property SS_DESC As String
        Get
            Return _SS_DESC
        End Get
        Set(value As String)
            _SS_DESC = value
        End Set
    End Property
    ''' <summary>
    ''' SHORT_DESC satisfies IHasDescriptions by aliasing SS_DESC instead of adding a separate
    ''' column.
    ''' </summary>
    Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
        Get
            Return _SS_DESC
        End Get
        Set(value As String)
            _SS_DESC = value
        End Set
    End Property

    Public Property SS_CLASS As String

    ''' <summary>
    ''' LAST_MODIFIED is nullable, so Nothing is a valid value for a record with no recorded change
    ''' time.
    ''' </summary>
    Public Property LAST_MODIFIED As DateTimeOffset? Implements ITransferableEntityWithoutLifeCycle.LAST_MODIFIED

    ''' <summary>
    ''' TRANSFERRED_STR holds the text form behind TRANSFERRED.
    ''' </summary>
    Private _TRANSFERRED_STR As String
    <Obsolete>
    Public Property TRANSFERRED_STR As String
        Get
            Return _TRANSFERRED_STR
        End Get
        Protected Set(value As String)
            _TRANSFERRED_STR = value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the enum's description text, and the getter converts that stored text back
    ''' to NullableBool with EdmFunctions.ConvertNullableBool. Values exist only as text in the
    ''' entity.
    ''' </summary>
    Public Property TRANSFERRED As NullableBool Implements ITransferableEntityWithoutLifeCycle.TRANSFERRED
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(TRANSFERRED_STR)
        End Get
        Set(value As NullableBool)
            TRANSFERRED_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    ''' <summary>
    ''' The fully qualified Implements clause binds UNIQUE_ID to IEntityWithUniqueId.UNIQUE_ID.
    ''' </summary>
    Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID

    Private _LOG_HS_STR As String
    <Obsolete>
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property

    ''' <summary>
    ''' LOG_HS uses the same text-backed conversion as TRANSFERRED but is not bound to any interface
    ''' member.
    ''' </summary>
    Public Property LOG_HS As NullableBool
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            LOG_HS_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    Public Property SS_STYLE1 As String

    Public Property SS_STYLE2 As String

    Private _ALLOW_MODIFY_STR As String
    <Obsolete>
    Public Property ALLOW_MODIFY_STR As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property

    ''' <summary>
    ''' ALLOW_MODIFY converts with ConvertAllowModify instead of ConvertNullableBool, so its stored
    ''' text maps to AllowModify values.
    ''' </summary>
    Public Property ALLOW_MODIFY As AllowModify
        Get
            Return Enums.EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(value As AllowModify)
            ALLOW_MODIFY_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    Private _ACTIVE_STR As String
    <Obsolete>
    Public Property ACTIVE_STR As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(value As String)
            _ACTIVE_STR = value
        End Set
    End Property

    ''' <summary>
    ''' ACTIVE is the member IDeactivatableEntity works through. It is stored as text in ACTIVE_STR.
    ''' </summary>
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            ACTIVE_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    Private _APPROVED_STR As String
    <Obsolete>
    Public Property APPROVED_STR As String
        Get
            Return _APPROVED_STR
        End Get
        Protected Set(value As String)
            _APPROVED_STR = value
        End Set
    End Property

    ''' <summary>
    ''' APPROVED backs IApprovedStateEntity, with its text kept in APPROVED_STR.
    ''' </summary>
    Public Property APPROVED As NullableBool Implements IApprovedStateEntity.APPROVED
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(APPROVED_STR)
        End Get
        Set(value As NullableBool)
            APPROVED_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    Private _REJECTED_STR As String
    <Obsolete>
    Public Property REJECTED_STR As String
        Get
            Return _REJECTED_STR
        End Get
        Protected Set(value As String)
            _REJECTED_STR = value
        End Set
    End Property

    ''' <summary>
    ''' REJECTED is independent of APPROVED: nothing here keeps the two consistent with each other.
    ''' </summary>
    Public Property REJECTED As NullableBool
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(REJECTED_STR)
        End Get
        Set(value As NullableBool)
            REJECTED_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    Private _HISTORIC_STR As String
    <Obsolete>
    Public Property HISTORIC_STR As String
        Get
            Return _HISTORIC_STR
        End Get
        Protected Set(value As String)
            _HISTORIC_STR = value
        End Set
    End Property

    ''' <summary>
    ''' HISTORIC follows the same text-backed NullableBool pattern and is not tied to any interface.
    ''' </summary>
    Public Property HISTORIC As NullableBool
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(HISTORIC_STR)
        End Get
        Set(value As NullableBool)
            HISTORIC_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    ''' <summary>
    ''' mWHAT is the private store for WHAT, so the deletion guard below cannot be bypassed through
    ''' a public setter.
    ''' </summary>
    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once the stored text equals the description of What.ObjectDeleted, later assignments
            ' are silently dropped. For example, after WHAT is set to the deleted marker, setting
            ' it to another action leaves it unchanged.
            If mWHAT <> EnumExtensions.GetDescription(RnD.Common.Enums.What.ObjectDeleted) Then
                mWHAT = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' WHAT_DESCRIPTION has no such guard and can still be changed after deletion.
    ''' </summary>
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' The constructor sets EnableHistory to True, so code that wants to skip history must turn it
    ''' off after construction.
    ''' </summary>
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    ''' <summary>
    ''' The entity is its own auditable object, so IHasAuditableEntity callers get this same
    ''' instance.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' The navigation collections are Overridable, as Entity Framework needs for proxies. Assigning
    ''' Nothing to any of them removes the empty-set guarantee made in the constructor.
    ''' </summary>
    Public Overridable Property RndvRts As ICollection(Of RndvRt)
    Public Overridable Property RndvLcTrs As ICollection(Of RndvLcTr)
    Public Overridable Property RndvLcTrs1 As ICollection(Of RndvLcTr)
    Public Overridable Property RndvScs As ICollection(Of RndvSc)
    Public Overridable Property RndvSt As ICollection(Of RndvSt)
    Public Overridable Property RndvScPg As ICollection(Of RndvScPg)
    Public Overridable Property RndvScPa As ICollection(Of RndvScPa)
    Public Overridable Property RndvScMe As ICollection(Of RndvScMe)
    Public Overridable Property RndvDc As ICollection(Of RndvDc)
    Public Overridable Property RndvRqIc As ICollection(Of RndvRqIc)
    Public Overridable Property RndvScIc As ICollection(Of RndvScIc)
    Public Overridable Property RndvIe As ICollection(Of RndvIe)
    Public Overridable Property RndvIp As ICollection(Of RndvIp)
    Public Overridable Property RndvMt As ICollection(Of RndvMt)
    Public Overridable Property RndvPp As ICollection(Of RndvPp)
    Public Overridable Property RndvPr As ICollection(Of RndvPr)
    Public Overridable Property RndvAu As ICollection(Of RndvAu)
    Public Overridable Property RndvPt As ICollection(Of RndvPt)
    Public Overridable Property RndvSd As ICollection(Of RndvSd)
    Public Overridable Property RndvUp As ICollection(Of RndvUp)
    Public Overridable Property RndvLo As ICollection(Of RndvLo)
    Public Overridable Property RndvLoType As ICollection(Of RndvLoType)
    Public Overridable Property RndvStype As ICollection(Of RndvStype)
    Public Overridable Property RndvSpApproval As ICollection(Of RndvSpApproval)
    Public Overridable Property RndvSpSsApproval As ICollection(Of RndvSpSsApproval)
    Public Overridable Property RndvWt As ICollection(Of RndvWt)
    Public Overridable Property RndvPlt As ICollection(Of RndvPlt)
    Public Overridable Property RndvWs As ICollection(Of RndvWs)
    Public Overridable Property RndvPl As ICollection(Of RndvPl)
    Public Overridable Property RndvUs As ICollection(Of RndvUs)
    Public Overridable Property RndvCy As ICollection(Of RndvCy)
    Public Overridable Property RndvEq As ICollection(Of RndvEq)
    Public Overridable Property RndvWp As ICollection(Of RndvWp)
    ''' <summary>
    ''' RndvSsLang holds the per-language rows that LanguageView exposes.
    ''' </summary>
    Public Overridable Property RndvSsLang As ICollection(Of RndvSsLang)
    Public Overridable Property RndvWf As ICollection(Of RndvWf)
    Public Overridable Property RndvWfIc As ICollection(Of RndvWfIc)
    Public Overridable Property RndvSp As ICollection(Of RndvSp)
    Public Overridable Property RndvSpIc As ICollection(Of RndvSpIc)
    Public Overridable Property RndvWfTp As ICollection(Of RndvWfTp)
    Public Overridable Property RndvFr As ICollection(Of RndvFr)
    Public Overridable Property RndvLy As ICollection(Of RndvLy)
    Public Overridable Property RndvTk As ICollection(Of RndvTk)
    Public Overridable Property RndvAl As ICollection(Of RndvAl)
    Public Overridable Property RndvSyn As ICollection(Of RndvSyn)
    Public Overridable Property RndvGr As ICollection(Of RndvGr)
    Public Overridable Property RndvFn As ICollection(Of RndvFn)
    Public Overridable Property RndvComp As ICollection(Of RndvComp)
    Public Overridable Property RndvEnIc As ICollection(Of RndvEnIc)
    Public Overridable Property RndvReg As ICollection(Of RndvReg)
    Public Overridable Property RndvEn As ICollection(Of RndvEn)
    Public Overridable Property RndvContact As ICollection(Of RndvContact)
    Public Overridable Property RndvLc As ICollection(Of RndvLc)
    Public Overridable Property RndvCm As ICollection(Of RndvCm)
    Public Overridable Property RndvSch As ICollection(Of RndvSch)
    Public Overridable Property RndvEt As ICollection(Of RndvEt)
    Public Overridable Property RndvSchEvIc As ICollection(Of RndvSchEvIc)

    ''' <summary>
    ''' The text comes from RnDConnection.GetStringFunction, not from any field formatted here.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
