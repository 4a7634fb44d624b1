' Holds one audit-trail entry for a contact detail, implementing IStandardAuditEntity with who,
' what, why and when plus the transaction and event sequence numbers. Its key combines CONTACT,
' CONTACT_DETAIL_TP and CONTACT_DETAIL_TP_SEQ with CONTACT_VERSION, and ToString defers to
' RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvContactDetailsHs
    Inherits BaseEntity
    Implements IEntity, IStandardAuditEntity

    '----------------
    ' Properties
    '----------------
    <EntityKey(1)>
    Public Property CONTACT() As Decimal    'NUMBER(7,0)            
    <EntityKey(2)>
    Public Property CONTACT_DETAIL_TP() As Decimal    'NUMBER(10,0)          
    ''' <summary>
    ''' CONTACT_DETAIL_TP_SEQ is NUMBER(6,0), so it holds whole values up to 999,999 even though the
    ''' Decimal type is wider.
    ''' </summary>
    <EntityKey(3)>
    Public Property CONTACT_DETAIL_TP_SEQ() As Decimal    'NUMBER(6,0)           
    Public Property WHO() As Decimal Implements IStandardAuditEntity.WHO    'NUMBER(8,0)           
    Public Property WHO_DESCRIPTION() As [String] Implements IStandardAuditEntity.WHO_DESCRIPTION    'VARCHAR2(100)         
    Public Property WHAT() As [String] Implements IStandardAuditEntity.WHAT    'CHAR(3)               
    Public Property WHAT_DESCRIPTION() As [String] Implements IStandardAuditEntity.WHAT_DESCRIPTION    'VARCHAR2(4000)        
    Public Property LOGDATE() As DateTimeOffset Implements IStandardAuditEntity.LOGDATE    'TIMESTAMP(6)          
    Public Property WHY() As [String] Implements IStandardAuditEntity.WHY    'CHAR(3)               
    Public Property TR_SEQ() As Decimal Implements IStandardAuditEntity.TR_SEQ    'NUMBER(10,0)          
    Public Property EV_SEQ() As Decimal Implements IStandardAuditEntity.EV_SEQ    'NUMBER(10,0)          
    Public Property DETAILS() As [String] Implements IStandardAuditEntity.DETAILS    'CLOB                  
    ''' <summary>
    ''' The ordinal 13 matches CONTACT_VERSION's position as the thirteenth property, after the
    ''' three leading key columns and the nine audit fields, instead of following on as 4.
    ''' </summary>
    <EntityKey(13)>
    Public Property CONTACT_VERSION() As Decimal    'NUMBER(8,0)           
    Public Property LANG_ID() As Nullable(Of Decimal) Implements IStandardAuditEntity.LANG_ID    'NUMBER(10,0)          

    '------------
    ' Methods
    '------------

#Region "ToString"
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region


End Class
