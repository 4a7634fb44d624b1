' Data transfer objects for lifecycle status transitions and for access rights. A
' StatusTransitionDTO gathers a transition's display data, flags, actions and authorizations, and
' each authorization lists the users and user profiles it covers. AccessRightDTO adds display
' fields to the user and profile ID pair from AccessRightKeyDTO, and works out both its kind and
' its description from those values on every read.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports YAXLib

Namespace Model
    Public Class StatusTransitionDTO

        Inherits BaseDTO

        Public Property LifeCycleID() As Decimal?
        Public Property LifeCycleVersion() As Decimal?
        Public Property LifeCycleDescription() As String
        Public Property StatusFrom() As Decimal?
        Public Property StatusTo() As Decimal?
        Public Property StatusToName() As String
        Public Property StatusToColor() As Byte()
        Public Property StatusToSsStyle1() As String
        Public Property StatusToSsStyle2() As String
        Public Property StatusToClass() As String
        Public Property TransitionNumber() As Decimal
        Public Property Condition() As String
        ''' <summary>
        ''' Actions is typed as IEnumerable, so items cannot be added through this property, while
        ''' Authorizations is a List that callers can change in place.
        ''' </summary>
        Public Property Actions() As IEnumerable(Of TransitionActionDTO)
        Public Property Authorizations() As List(Of TransitionAuthorizationDTO)

        Public Property StatusFromName() As String

        Public Property SignRequired() As NullableBool
        Public Property SignOffRequired() As NullableBool
        Public Property Approve() As NullableBool
        Public Property Reject() As NullableBool
        Public Property NotifRequired() As NullableBool
        Public Property CommentRequired() As NullableBool
        Public Property TransitionOnlyManual() As NullableBool
        Public Property StopFurtherEval() As NullableBool

        ''' <summary>
        ''' Overloads hides the base class member with the same name; this version ignores all
        ''' instance state and always returns StatusTransition.
        ''' </summary>
        Public ReadOnly Overloads Property ObjectType() As ObjectType
            Get
                Return ObjectType.StatusTransition
            End Get
        End Property
    End Class

    Public Class TransitionActionDTO
        Inherits BaseDTO
        Public Property Sequence() As Decimal
        Public Property Action() As String

    End Class

    Public Class TransitionAuthorizationDTO

        Inherits BaseDTO

        ''' <summary>
        ''' These repeat the key fields of the owning transition, but unlike StatusFrom and StatusTo
        ''' on StatusTransitionDTO they are not nullable, so an unset value reads as zero.
        ''' </summary>
        Public Property StatusFrom() As Decimal
        Public Property StatusTo() As Decimal
        Public Property TransitionNumber() As Decimal
        Public Property AuthorizationType() As Decimal
        Public Property AuthorizationId() As Decimal?
        Public Property Condition() As String

        Public Property Users() As List(Of UserIdentificationDTO)
        Public Property UserProfiles() As List(Of UserProfileIdentificationDTO)

    End Class


    Public Class AccessRightKeyDTO
        Inherits BaseDTO
        Public Property UserProfileId() As Decimal
        Public Property UserId() As Decimal
    End Class

    ''' <summary>
    ''' YAXLib writes this class under the element name AccessRight instead of the class name.
    ''' </summary>
    <YAXSerializeAs("AccessRight")>
    Public Class AccessRightDTO
        Inherits AccessRightKeyDTO
        Public Property UserProfileDescription() As String
        Public Property UserName() As String
        Public Property UserFullName() As String
        Public Property UserEmail() As String
        Public Property AccessType() As String

        Public Property AccessRightType() As AccessRightType
            Get
                ' Only UserId decides the kind: any nonzero value means a user, and zero means a
                ' profile whatever UserProfileId holds. For example, UserId 0 with UserProfileId 7
                ' gives UserProfile.
                If UserId <> 0 Then
                    Return AccessRightType.User
                Else
                    Return AccessRightType.UserProfile
                End If
            End Get
            Set(ByVal value As AccessRightType)
                'LEFT a NO because we want to mark it as NOT IGNORED in serialization
            End Set
        End Property

        Public Property AccessRightDescription() As String
            Get
                Select Case AccessRightType
                    Case AccessRightType.UserProfile
                        Return Me.UserProfileDescription
                    Case AccessRightType.User
                        ' For users the full name comes first, and UserName is used when the full
                        ' name is null or empty. So a user with an empty full name and UserName
                        ' set shows UserName.
                        If Not String.IsNullOrEmpty(Me.UserFullName) Then
                            Return Me.UserFullName
                        Else
                            Return Me.UserName
                        End If
                    Case Else
                        Return String.Empty
                End Select
            End Get
            Set(ByVal value As String)
                'LEFT a NO because we want to mark it as NOT IGNORED in serialization
            End Set
        End Property
    End Class

End Namespace
