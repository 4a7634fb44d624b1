' Wraps one access-right DTO as a customization object tied to a parent instance. Read-only user
' and profile fields come straight from the DTO. The three settable properties each ignore an
' unchanged value, write the DTO and call NotifyPropertyChanged. That call reaches the
' CommitChanges override below, which saves the whole wrapper through the API unless the session
' has saving disabled.
#Region "Imports"

Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

#End Region

Namespace Model

    Public Class AccessRight
        Inherits BaseCustomisationObject(Of AccessRightDTO)
        Implements IAccessRight

        ''' <summary>
        ''' Set once by the constructor and only read afterwards, through ParentInstance.
        ''' </summary>
        Private _mParentInstance As IStandardCustomizationObject

        Public Sub New(accessRightDTO As AccessRightDTO, api As API.IAPI, aParentInstance As IStandardCustomizationObject)
            MyBase.New(accessRightDTO, api)
            _mParentInstance = aParentInstance

        End Sub

        Public ReadOnly Property UserProfileDescription As String Implements IAccessRight.UserProfileDescription
            Get
                Return InternalDTO.UserProfileDescription
            End Get
        End Property

        Public ReadOnly Property ParentInstance As IStandardCustomizationObject Implements IAccessRight.ParentInstance
            Get
                Return _mParentInstance
            End Get
        End Property

        Public ReadOnly Property AccessRightType As AccessRightType Implements IAccessRight.AccessRightType
            Get
                Return InternalDTO.AccessRightType
            End Get
        End Property

        Public ReadOnly Property UserName As String Implements IAccessRight.UserName
            Get
                Return InternalDTO.UserName
            End Get
        End Property

        Public ReadOnly Property UserFullName As String Implements IAccessRight.UserFullName
            Get
                Return InternalDTO.UserFullName
            End Get
        End Property

        Public ReadOnly Property UserEmail As String Implements IAccessRight.UserEmail
            Get
                Return InternalDTO.UserEmail
            End Get
        End Property

        Public Property AccessType As String Implements IAccessRight.AccessType
            Get
                Return InternalDTO.AccessType
            End Get
            Set(value As String)

                ' String.Compare returns 0 for equal strings, including two Nothing values, so an
                ' unchanged value causes no DTO write and no save.
                If String.Compare(value, InternalDTO.AccessType) = 0 Then Return
                InternalDTO.AccessType = value
                NotifyPropertyChanged()
            End Set
        End Property

        Public Property UserProfileId As String Implements IAccessRight.UserProfileId
            Get
                Return InternalDTO.UserProfileId.ToString
            End Get
            Set(value As String)
                ' The ID is stored as a Decimal, so the compare uses its text form; "5" against a
                ' stored 5 is skipped, but "05" differs, parses back to 5 and still triggers a
                ' save.
                If String.Compare(value, InternalDTO.UserProfileId.ToString) = 0 Then Return
                ' A non-numeric or Nothing value makes Decimal.Parse throw before the DTO is
                ' changed.
                InternalDTO.UserProfileId = Decimal.Parse(value)
                NotifyPropertyChanged()
            End Set
        End Property

        Public Property UserId As String Implements IAccessRight.UserId
            Get
                Return InternalDTO.UserId.ToString
            End Get
            Set(value As String)
                If String.Compare(value, InternalDTO.UserId.ToString) = 0 Then Return
                InternalDTO.UserId = Decimal.Parse(value)
                NotifyPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' Called by NotifyPropertyChanged after each effective setter change, so each change is
        ''' saved separately.
        ''' </summary>
        Friend Overrides Sub CommitChanges()

            InstanceAPI.SaveAccessRight(Me)
        End Sub

    End Class

End Namespace
