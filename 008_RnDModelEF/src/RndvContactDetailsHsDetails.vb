' Records the property-level change details for one contact-detail audit entry, keyed by CONTACT,
' CONTACT_DETAIL_TP and CONTACT_DETAIL_TP_SEQ. It satisfies IExtendedAuditEntity with sequence
' numbers, the property name, and old and new values.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvContactDetailsHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

    '----------------
    ' Properties
    '----------------
    <EntityKey(1)>
    Public Property CONTACT() As Decimal    'NUMBER(7,0)            
    <EntityKey(2)>
    Public Property CONTACT_DETAIL_TP() As Decimal    'NUMBER(10,0)          
    <EntityKey(3)>
    Public Property CONTACT_DETAIL_TP_SEQ() As Decimal    'NUMBER(6,0)           
    ''' <summary>
    ''' TR_SEQ and EV_SEQ use the same NUMBER(10,0) types as in RndvContactDetailsHs, but unlike
    ''' that class this one has no CONTACT_VERSION key.
    ''' </summary>
    Public Property TR_SEQ() As Decimal Implements IExtendedAuditEntity.TR_SEQ    'NUMBER(10,0)          
    Public Property EV_SEQ() As Decimal Implements IExtendedAuditEntity.EV_SEQ    'NUMBER(10,0)          
    Public Property [PROPERTY]() As [String] Implements IExtendedAuditEntity.[PROPERTY]    'VARCHAR2(30)          
    Public Property OLD_VALUE() As [String] Implements IExtendedAuditEntity.OLD_VALUE    'CLOB                  
    Public Property NEW_VALUE() As [String] Implements IExtendedAuditEntity.NEW_VALUE    'CLOB                  

    '------------
    ' Methods
    '------------

#Region "ToString"
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region


End Class
