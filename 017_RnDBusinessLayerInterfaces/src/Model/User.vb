' Define three views of a user. UserHeaderDTO holds the base record, the contact, and lifecycle
' and sequence data; its access right and object type are fixed. UserFullDTO extends it with child
' collections, and EvaluateNestedTypes turns each one into a list. UserIdentificationDTO is a
' lightweight identity whose FullName builds a display name from the name parts, or falls back to
' the login name.
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports System.ComponentModel.DataAnnotations

Namespace Model
    ''' <summary>
    ''' All the information related with an User.
    ''' </summary>
    Public Class UserFullDTO
        Inherits UserHeaderDTO
        Implements IEnumeratorEvaluator, IHasAttributes

#Region " Properties "

        'DIFFERS FROM UserHeaderDTO
        Public Property Attributes As IEnumerable(Of AttributeDTO) Implements IHasAttributes.Attributes
        Public Property UserProfiles As IEnumerable(Of UserProfileHeaderDTO)
        Public Property Tasks As IEnumerable(Of TaskDefinitionFullDTO)
        Public Property Preferences As IEnumerable(Of Object)
        Public Property Fars As IEnumerable(Of Object)
        Public Property Competences As IEnumerable(Of CompetenceHeaderDTO)

#End Region

        ''' <summary>
        ''' Each non-null collection is enumerated once with ToList and replaced by the list. Any
        ''' deferred query behind it therefore runs now and is not re-run on later enumeration.
        ''' Collections that are Nothing stay Nothing, and the order of the steps does not matter.
        ''' </summary>
        Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes
            If Me.Attributes IsNot Nothing Then
                Me.Attributes = Me.Attributes.ToList
            End If
            If UserProfiles IsNot Nothing Then
                UserProfiles = UserProfiles.ToList
            End If
            If Tasks IsNot Nothing Then
                Tasks = Tasks.ToList
            End If
            If Preferences IsNot Nothing Then
                Preferences = Preferences.ToList
            End If
            If Fars IsNot Nothing Then
                Fars = Fars.ToList
            End If
            If Competences IsNot Nothing Then
                Competences = Competences.ToList
            End If
        End Sub

    End Class


    Public Class UserHeaderDTO
        Inherits HasComputedAllowModify
        Implements IDTOWithSequence, IDTOWithLifecycle

#Region " Calculated "

        ''' <summary>
        ''' Full name of the user
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property FullName As String
            Get
                ' The null-conditional gives Nothing when no Contact is attached, rather than
                ' throwing.
                Return Contact?.FullName
            End Get
        End Property

#End Region

#Region " Base properties "

        <Required>
        <MaxRangeDecimal(12)>
        Public Property ID As Decimal

        <Required>
        <MaxLength(255)>
        Public Property UserName As String

        Public Property EffectiveFrom As DateTimeOffset?

        Public Property EffectiveTill As DateTimeOffset?

        Public Property IsTemplate As NullableBool

        Public Property LogHistory As NullableBool

        Public Property LanguageId As Decimal

        <MaxRangeDecimal(12, 4)>
        Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion

        <MaxLength(255)>
        Public Property StatusStyle1 As String

        Public Property NamedUser As NullableBool

        Public Property External As NullableBool

#End Region

#Region " Child objects "

        Public Property Contact As ContactFullDTO

#End Region

#Region " Sequence "

        Public Property Sequence As Decimal? Implements IDTOWithSequence.Sequence

#End Region

        ''' <summary>
        ''' The getter always returns FullAccess. The setter accepts a value and discards it, so
        ''' anything that assigns this overridden property leaves the result unchanged.
        ''' </summary>
        Public Overrides Property AccessRight As AccessRight
            Get
                Return RnD.Common.Enums.AccessRight.FullAccess
            End Get
            Set
                'Nothing: the value is always set internally
            End Set
        End Property

        ''' <summary>
        ''' Always USR; as with AccessRight, an assigned value is silently ignored.
        ''' </summary>
        Public Property ObjectType As ObjectType
            Get
                Return RnD.Common.Enums.ObjectType.USR
            End Get
            Set
                'Nothing, the objecttype is fixed internally
            End Set
        End Property

        ''' <summary>
        ''' Actions tasks the user can be helping with. Defined via link with LaunchpadAction definitions
        ''' </summary>
        ''' <returns></returns>
        Public Property AssignedLaunchpad As Decimal?

        <MaxRangeDecimal(12, 0)>
        Public Property LifeCycle As Decimal?

        Public Property Active As NullableBool

        ''' <summary>
        ''' Status and LifecycleVersion are what IDTOWithLifecycle exposes; LifeCycle above is not
        ''' part of that interface.
        ''' </summary>
        Public Property Status As Decimal? Implements IDTOWithLifecycle.Status
        Public Property StatusDescription As String

        Public Property AllowModify As AllowModify
    End Class

    ''' <summary>
    ''' Minimal user identity: ID, login name and name parts, without contact or lifecycle data.
    ''' </summary>
    Public Class UserIdentificationDTO
        Inherits BaseDTO

        <Required>
        <MaxRangeDecimal(12)>
        Public Property ID As Decimal

        Public Property Username As String
        Public Property FirstName As String
        Public Property MiddleName As String
        Public Property LastName As String

        '??: can you imagine a contact without al least a name?
        Public ReadOnly Property FullName As String
            Get
                'due to data inconsistencies some in the programm have use loginname instead of formal name...

                If String.IsNullOrEmpty(FirstName) AndAlso String.IsNullOrEmpty(LastName) AndAlso String.IsNullOrEmpty(MiddleName) Then
                    ' Only when all three name parts are null or empty is the login name used, and
                    ' it may itself be Nothing.
                    Return Username
                Else
                    Dim lGivenNames As String = String.Empty

                    ' Given names are first and middle joined by a space when both exist;
                    ' otherwise whichever one is present.
                    If Not String.IsNullOrEmpty(FirstName) AndAlso Not String.IsNullOrEmpty(MiddleName) Then
                        lGivenNames = String.Join(" ", FirstName, MiddleName)
                    ElseIf Not String.IsNullOrEmpty(FirstName) Then
                        lGivenNames = FirstName
                    ElseIf Not String.IsNullOrEmpty(MiddleName) Then
                        lGivenNames = MiddleName
                    End If

                    ' With a last name the result is "Last, Given", so First "Ann", Middle "B" and
                    ' Last "Smith" give "Smith, Ann B". Without one, only the given names are
                    ' returned.
                    If Not String.IsNullOrEmpty(lGivenNames) Then
                        If Not String.IsNullOrEmpty(LastName) Then
                            Return String.Join(", ", LastName, lGivenNames)
                        Else
                            Return lGivenNames
                        End If
                    Else
                        ' Reached only when there are no given names, so the outer check
                        ' guarantees LastName is non-empty here; Last "Smith" alone gives "Smith".
                        Return LastName
                    End If
                End If
            End Get
        End Property

    End Class

End Namespace
