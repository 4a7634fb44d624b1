' Maps a record keyed by DC alone, holding a description, a tooltip, an optional creation stamp
' and creator, and a binary DATA payload. ToString delegates to RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Model.EF.Attributes

Public Class RndvContactDc
    Inherits BaseEntity
    Implements IEntity

    '----------------
    ' Properties
    '----------------
    <EntityKey(1)>
    Public Property DC() As Decimal    'NUMBER(10,0)          
    Public Property DESCRIPTION() As [String]    'VARCHAR2(100)         
    ''' <summary>
    ''' CREATION_DATE and CREATED_BY are Nullable, so either may hold no value, unlike the
    ''' non-nullable key.
    ''' </summary>
    Public Property CREATION_DATE() As Nullable(Of DateTimeOffset)    'TIMESTAMP(6)          
    Public Property CREATED_BY() As Nullable(Of Decimal)    'NUMBER(10,0)          
    Public Property TOOLTIP() As [String]    'VARCHAR2(4000)        
    Public Property DATA() As [Byte]()    'BLOB                  

    '------------
    ' Methods
    '------------

#Region "ToString"
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region


End Class
