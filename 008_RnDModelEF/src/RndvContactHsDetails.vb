' Carries the property-level old and new values for a contact-level audit entry, implementing
' IExtendedAuditEntity with the same TR_SEQ and EV_SEQ fields found on RndvContactHs. CONTACT is
' its only EntityKey.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvContactHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

    '----------------
    ' Properties
    '----------------
    <EntityKey(1)>
    Public Property CONTACT() As Decimal    'NUMBER(7,0)            
    Public Property TR_SEQ() As Decimal Implements IExtendedAuditEntity.TR_SEQ    'NUMBER(10,0)          
    Public Property EV_SEQ() As Decimal Implements IExtendedAuditEntity.EV_SEQ    'NUMBER(10,0)          
    ''' <summary>
    ''' PROPERTY is bracketed because Property is a reserved word in Visual Basic, and it holds up
    ''' to 30 characters.
    ''' </summary>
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
