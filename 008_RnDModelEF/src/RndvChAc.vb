' An access-right row keyed by CH. It exposes the right as an enum while storing it as a string.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Partial Public Class RndvChAc
    Inherits BaseEntity
    Implements IEntity
    Implements IAccessRightEntity

    ''' <summary>
    ''' The backing field holds the stored text. Only AccessRight converts it to and from the enum.
    ''' </summary>
    Private _AR_STR As String

    <Attributes.EntityKey(1)>
    Public Property CH As Decimal
    Public Property UP As Decimal Implements IAccessRightEntity.UP
    Public Property US As Decimal Implements IAccessRightEntity.US

    ''' <summary>
    ''' The setter is Protected, so outside code changes the value through AccessRight.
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

    ''' <summary>
    ''' Each read parses AR_STR again through ConvertAccessRight. Each write stores the enum's
    ''' description text, so the string stays the only state.
    ''' </summary>
    Public Property AccessRight As AccessRight Implements IAccessRightEntity.AccessRight
        Get
            Return Enums.EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            AR_STR = value.GetDescription()
        End Set
    End Property

    ''' <summary>
    ''' This navigates to the parent RndvCh row.
    ''' </summary>
    Public Overridable Property RndvCh As RndvCh

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
'-- eof
