' Holds the summary data of a competence: descriptions, identifiers, lifecycle and status values,
' and display text. It fulfils three interfaces by mapping UNIQUE_ID, ID, LifecycleVersion and
' Status onto their members, while LifeCycle and the descriptions stay plain properties.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Validation
Imports RnD.Model.SimpleCache
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common

Namespace Model
    Public Class CompetenceHeaderDTO
        Inherits BaseDTO
        Implements IDTOWithLifecycle
        Implements IHasId
        Implements IAssignableToWorkspaceDTO

        ''' <summary>
        ''' DataAnnotations limits Description to 80 characters and ShortDescription to 20.
        ''' </summary>
        <MaxLength(80)> Public Property Description As String
        <MaxLength(20)> Public Property ShortDescription As String
        Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID
        ''' <summary>
        ''' Read-only and fixed to ObjectType.Competence, so every instance reports the same type
        ''' and nothing is stored.
        ''' </summary>
        Public ReadOnly Property ObjectType As ObjectType
            Get
                Return ObjectType.Competence
            End Get
        End Property
        Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion
        Public Property LifeCycle As Decimal?
        Public Property Status As Decimal? Implements IDTOWithLifecycle.Status
        Public Property Active As NullableBool
        Public Property AllowModify As AllowModify
        Public Property StatusDescription As String
        <MaxLength(255)> Public Property StatusStyle1 As String
        <MaxLength(40)> Public Property LifeCycleDescription As String
        Public Property ID As Decimal? Implements IHasId.ID
        Public Property LogHistory As NullableBool
        Public Property Certification As NullableBool
    End Class

End Namespace
