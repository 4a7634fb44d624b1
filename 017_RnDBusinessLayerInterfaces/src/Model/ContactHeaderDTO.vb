' Carries one contact's header data: a required numeric ID, email, phone, company and name fields,
' plus lifecycle, version, active and status values, each bounded by its validation attribute.
' FullName, AccessRight and ObjectType are computed on every read and drop any value assigned to
' them, so neither callers nor deserialization can change them. Two shared helpers format a
' display name as last name, then first and middle names.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Model
    Public Class ContactHeaderDTO
        Inherits HasComputedAllowModify
        Implements IDTOWithLifecycle


#Region "Properties"

        <Required, MaxRangeDecimal(12)>
        Public Property ID As Decimal

        Public Property ApplicationUser As NullableBool

        <MaxLength(255)>
        Public Property PrimaryEmail As String

        <MaxLength(80)>
        Public Property Title As String


        <MaxRangeDecimal(12)>
        Public Property Company As Decimal?

        <MaxLength(20)>
        Public Property FunctionName As String

        <MaxLength(20)>
        Public Property PhoneNumber As String

        Public Property LogHistory As NullableBool

        Public Property AccountName As String

        Public Property CompanyDescription As String

        <MaxLength(80)>
        Public Property FirstName As String

        <MaxLength(80)>
        Public Property MiddleName As String

        <MaxLength(80)>
        Public Property LastName As String

        ''' <summary>
        ''' Rebuilt from the three name fields through GetUserFullName on every read; the empty
        ''' setter discards its value, so assigning a full name has no effect.
        ''' </summary>
        Public Property FullName As String
            Get
                Return GetUserFullName(FirstName, MiddleName, LastName)
            End Get
            Set(value As String)
            End Set
        End Property

        ''' <summary>
        ''' Always reports Read whatever is assigned; the empty setter keeps the overridden property
        ''' writable while ignoring the value.
        ''' </summary>
        Public Overrides Property AccessRight As AccessRight
            Get
                Return RnD.Common.Enums.AccessRight.Read
            End Get
            Set(value As AccessRight)

            End Set
        End Property

        ''' <summary>
        ''' Fixed to Contact; assignments are ignored.
        ''' </summary>
        Public Property ObjectType As ObjectType
            Get
                Return RnD.Common.Enums.ObjectType.Contact
            End Get
            Set(value As ObjectType)
            End Set
        End Property

        ''' <summary>
        ''' Formats as last name, comma, first name, then middle name, skipping null or empty parts.
        ''' Example: L, F, M gives "L, F M"; L and M with no first name gives "L, M"; only F gives
        ''' "F"; all empty gives an empty string. The space added after each part is removed by the
        ''' final Trim.
        ''' </summary>
        Public Shared Function GetFullName(firstName As String, middleName As String, lastName As String) As String
            Dim result As String = String.Empty
            If Not String.IsNullOrEmpty(lastName) Then
                result = result + lastName
            End If

            If Not String.IsNullOrEmpty(firstName) Then
                If Not String.IsNullOrEmpty(result) Then
                    result = result + ", "
                End If
                result = result + firstName + " "
            End If

            If Not String.IsNullOrEmpty(middleName) Then
                ' A comma goes before the middle name only when no first name was added, because
                ' the first-name branch already placed one, and a last name came before it.
                If String.IsNullOrEmpty(firstName) AndAlso Not String.IsNullOrEmpty(result) Then
                    result = result + ", "
                End If
                result = result + middleName + " "
            End If
            Return result.Trim()
        End Function
#End Region

#Region "Tree Related"


#End Region

#Region "ComputedAllowModify"
        ''' <summary>
        ''' Stored in _LifeCycleID; unlike LifecycleVersion it is not bound to IDTOWithLifecycle.
        ''' </summary>
        <MaxRangeDecimal(12, 0)>
        Public Property LifeCycle As Decimal?
            Set(value As Decimal?)
                _LifeCycleID = value
            End Set
            Get
                Return _LifeCycleID
            End Get
        End Property
        Private _LifeCycleID As Decimal?

        <MaxRangeDecimal(12, 4)>
        Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion
            Set(value As Decimal?)
                _LifeCycleVersion = value

            End Set
            Get
                Return _LifeCycleVersion
            End Get
        End Property
        Private _LifeCycleVersion As Decimal?

        Public Property Active As NullableBool
            Get
                Return _IsActive
            End Get
            Set(value As NullableBool)
                _IsActive = value
            End Set
        End Property
        Private _IsActive As NullableBool

        <MaxLength(255)>
        Public Property StatusStyle1 As String
            Get
                Return _StatusStyle1
            End Get
            Set(value As String)
                _StatusStyle1 = value
            End Set
        End Property
        Private _StatusStyle1 As String

        Public Property Status As Decimal? Implements IDTOWithLifecycle.Status

        Public Property StatusDescription As String

        ''' <summary>
        ''' Declared Overloads with the same signature, so it hides the inherited AllowModify rather
        ''' than overriding it; code that holds the object as its base type reads the base member
        ''' instead.
        ''' </summary>
        Public Overloads Property AllowModify As AllowModify
#End Region

        ''' <summary>
        ''' Builds the same "Last, First Middle" format by the same steps as GetFullName; FullName
        ''' uses this one, so a format change here alone makes the two helpers disagree.
        ''' </summary>
        Public Shared Function GetUserFullName(aFirstName As String, aMiddleName As String, aLastName As String) As String
            Dim result As String = String.Empty
            If Not String.IsNullOrEmpty(aLastName) Then
                result = result + aLastName
            End If

            If Not String.IsNullOrEmpty(aFirstName) Then
                If Not String.IsNullOrEmpty(result) Then
                    result = result + ", "
                End If
                result = result + aFirstName + " "
            End If

            If Not String.IsNullOrEmpty(aMiddleName) Then
                If String.IsNullOrEmpty(aFirstName) AndAlso Not String.IsNullOrEmpty(result) Then
                    result = result + ", "
                End If
                result = result + aMiddleName + " "
            End If
            Return result.Trim()
        End Function


    End Class


End Namespace
