' Declares the data properties and navigation links of RndvBomHeader. Seven Decimal properties,
' ordered by EntityKey, form its composite key. Flag and access-right values are stored as raw
' strings behind obsolete properties with protected setters, and LOG_HS and AR convert to and from
' those strings, so other code should use the typed properties. The audit members satisfy the
' auditing interfaces, and AuditableEntity hands back the instance itself.
Option Strict On
Option Explicit On

Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Partial Public Class RndvBomHeader
    Implements IHasAuditableEntity

#Region "Properties"
    ''' <summary>
    ''' The seven EntityKey properties together identify one header, and the number in each
    ''' attribute fixes that property's place in the composite key.
    ''' </summary>
    <EntityKey(1)> _
    Public Property SP As Decimal
    <EntityKey(2)> _
    Public Property SP_VERSION As Decimal
    <EntityKey(3)> _
    Public Property LO As Decimal
    <EntityKey(4)> _
    Public Property ALTERNATIVE As Decimal
    <EntityKey(5)> _
    Public Property BOM_USAGE As Decimal
    <EntityKey(6)> _
    Public Property ICNODE As Decimal
    <EntityKey(7)> _
    Public Property IINODE As Decimal
    Public Property BASE_QUANTITY As Decimal
    Public Property IC As Decimal
    Public Property II As Decimal

    ''' <summary>
    ''' Changed only through the protected setter; DESCRIPTION in the other part of this class
    ''' writes it on every assignment.
    ''' </summary>
    Private _DESCRIPTION_COMPUTED As String
    <System.Obsolete()> _
    Public Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Read and written by DESCRIPTION only while no language delegate is set.
    ''' </summary>
    Private _DESCRIPTION_MAIN As String
    <System.Obsolete()> _
    Public Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property

    Public Property CONV_FACTOR As Nullable(Of Decimal)
    Public Property TO_UNIT As String
    Public Property CALC_FLAG As String
    Public Property UOM As String
    Public Property MIN_QTY As Nullable(Of Decimal)
    Public Property MAX_QTY As Nullable(Of Decimal)

    ''' <summary>
    ''' Raw text behind LOG_HS; set it through LOG_HS so the text always matches what
    ''' ConvertNullableBool can read back.
    ''' </summary>
    Private _LOG_HS_STR As String
    <System.Obsolete()> _
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property

    ''' <summary>
    ''' The getter converts the stored string on every read, and the setter stores the value's
    ''' GetDescription text, so the typed value and LOG_HS_STR stay in step.
    ''' </summary>
    Public Property LOG_HS As NullableBool
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            LOG_HS_STR = value.GetDescription()
        End Set
    End Property
    Public Property PLANT_EFFECTIVE_DATE As Nullable(Of System.DateTimeOffset)
    Public Property LY As Decimal
    Public Property LY_VERSION As Decimal

    Private _AR_STR As String
    <System.Obsolete()> _
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Same string round trip as LOG_HS: ConvertAccessRight on read and GetDescription on write,
    ''' kept in AR_STR.
    ''' </summary>
    Public Property AR As AccessRight
        Get
            Return Enums.EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            AR_STR = value.GetDescription()
        End Set
    End Property

    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the EntityCreated description, later assignments are ignored, so
            ' that marker survives any later write. While it is Nothing or any other text, each
            ' assignment goes through.
            If (mWHAT <> RnD.Common.Enums.What.EntityCreated.GetDescription()) Then mWHAT = value
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    ''' <summary>
    ''' The class implements IAuditable itself, so callers asking for the auditable entity get this
    ''' same object.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property


#End Region

#Region "Navigation Properties"
    ''' <summary>
    ''' The constructor in the other part assigns empty HashSets to these collections, so a new
    ''' instance starts with non-Nothing collections.
    ''' </summary>
    Public Overridable Property RndvBomHeaderLang As ICollection(Of RndvBomHeaderLang)

    ''' <summary>
    ''' AccessRights in the other part casts these rows to IAccessRightEntity.
    ''' </summary>
    <AccessRightObject()>
    <ConfigurationalAccessRightObject()>
    Public Overridable Property RndvBomHeaderAc As ICollection(Of RndvBomHeaderAc)
    Public Overridable Property RndvBomUsage As RndvBomUsage
    Public Overridable Property RndvLo As RndvLo
    Public Overridable Property RndvBomItem As ICollection(Of RndvBomItem)



#End Region

End Class
