' Entity row holding an attribute value for an RT record and a PP entry. IAttributeEntity exposes
' ROOT_PARENT_ID, AU, AU_VERSION, AUSEQ and VALUE so attribute code can handle it generically.
' IConfigurationalEntityWithContext adds a CONTEXT number plus five string keys. The key parts are
' ROOT_PARENT_ID, VERSION, PP and SEQ, and like RndvRpAu it carries no audit members.
Imports RnD.Common.Interfaces

Partial Public Class RndvRtPpAu
    Inherits BaseEntity
    Implements Common.IEntity, IConfigurationalEntityWithContext
    Implements IAttributeEntity
    Public Sub New()
    End Sub
    ''' <summary>
    ''' RT is auto-implemented with backing field _RT, which ROOT_PARENT_ID uses directly. Setting
    ''' ROOT_PARENT_ID to 12 therefore makes RT read 12.
    ''' </summary>
    Public Property RT As Decimal
    <Model.EF.Attributes.EntityKey(1)>
    Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            Return _RT
        End Get
        Set(value As Decimal)
            _RT = value
        End Set
    End Property
    Private _VERSION As Decimal
    <Model.EF.Attributes.EntityKey(2)>
    Public Property VERSION As Decimal
        Get
            Return _VERSION
        End Get
        Set(value As Decimal)
            _VERSION = value
        End Set
    End Property
    Private _PP As Decimal
    <Model.EF.Attributes.EntityKey(3)>
    Public Property PP As Decimal
        Get
            Return _PP
        End Get
        Set(value As Decimal)
            _PP = value
        End Set
    End Property
    ''' <summary>
    ''' PP_VERSION has no EntityKey attribute, so unlike IP_VERSION in RndvPtIpAu it is not part of
    ''' the key.
    ''' </summary>
    Public Property PP_VERSION As Decimal
    Public Property CONTEXT As Decimal Implements IConfigurationalEntityWithContext.CONTEXT
    Public Property CONTEXT_KEY1 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY1
    Public Property CONTEXT_KEY2 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY2
    Public Property CONTEXT_KEY3 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY3
    Public Property CONTEXT_KEY4 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY4
    Public Property CONTEXT_KEY5 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY5

    Public Property AU As Decimal Implements IAttributeEntity.AU
    Public Property AU_VERSION As Decimal Implements IAttributeEntity.AU_VERSION
    Public Property AUSEQ As Decimal Implements IAttributeEntity.AUSEQ
    Public Property VALUE As String Implements IAttributeEntity.VALUE
    ''' <summary>
    ''' SEQ carries key ordinal 15, the highest in this class, while the other key parts use 1 to 3.
    ''' </summary>
    <Model.EF.Attributes.EntityKey(15)>
    Public Property SEQ As Decimal
    <Obsolete>
    Public Property VALUE_MAIN As String
    ''' <summary>
    ''' Navigation to the related RndvAu entity.
    ''' </summary>
    Public Overridable Property RndvAu As RndvAu
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
