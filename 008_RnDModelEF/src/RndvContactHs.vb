' Maps one contact-level audit entry keyed only by CONTACT, exposing through IStandardAuditEntity
' who acted, what was done, why, when, and in which transaction and event. It has the same shape
' as RndvContactDetailsHs without the detail-type and version keys, and ToString is delegated to
' RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvContactHs
    Inherits BaseEntity
    Implements IEntity, IStandardAuditEntity

    '----------------
    ' Properties
    '----------------
    <EntityKey(1)>
    Public Property CONTACT() As Decimal    'NUMBER(7,0)            
    ''' <summary>
    ''' WHO and WHAT each pair a short code with a longer description column, while WHY has only its
    ''' CHAR(3) code.
    ''' </summary>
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
    ''' LANG_ID is the only nullable audit field here, so an entry may have no language.
    ''' </summary>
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
