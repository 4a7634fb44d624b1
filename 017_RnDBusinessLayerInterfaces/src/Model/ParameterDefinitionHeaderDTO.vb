' Holds one parameter definition header as a data transfer object: its identity, version,
' sequence, lifecycle and status, unit, default value, delay, three specification sets,
' calculation settings and comment state. Most members are plain auto-properties, and their
' attributes declare the length and numeric limits that validation enforces. Only the comment
' flag, the object type, the identifier and the text form are computed, all from the stored
' properties. ID serves both the versioning and the id interfaces.
Imports System.ComponentModel.DataAnnotations
Imports RnD
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes

Namespace Model
    Public Class ParameterDefinitionHeaderDTO
        Inherits HasComputedAllowModify
        Implements IDTOWithLifecycle
        Implements ISupportsVersioning
        Implements IHasId
        Implements IAssignableToWorkspaceDTO


#Region "ISupportsVersioning"
        ''' <summary>
        ''' One property implements both ISupportsVersioning.ObjectId and IHasId.ID, so the two can
        ''' never disagree.
        ''' </summary>
        Public Property ID As System.Nullable(Of Decimal) Implements ISupportsVersioning.ObjectId, IHasId.ID
#End Region

#Region "IHasVersion"
        ''' <summary>
        ''' Although the type is nullable, Required makes a missing version fail validation.
        ''' </summary>
        <Required(), MaxRangeDecimal(12, 4)>
        Public Property ObjectVersion As System.Nullable(Of Decimal) Implements ISupportsVersioning.ObjectVersion
#End Region

#Region "IHasDescription"
        <MaxLength(80)>
        Public Property Description As String
#End Region

#Region "IHasSequence"
        <MaxRangeDecimal(5)>
        Public Property Sequence As Decimal
#End Region

#Region "IDTOWithLifecycle"
        Public Property LogHistory As NullableBool
        Public Property IsTemplate As NullableBool


        <MaxRangeDecimal(12, 0)>
        Public Property LifeCycle As System.Nullable(Of Decimal)
        <MaxRangeDecimal(12, 4)>
        Public Property LifecycleVersion As System.Nullable(Of Decimal) Implements IDTOWithLifecycle.LifecycleVersion
        <MaxLength(40)>
        Public Property LifeCycleDescription As String
        <MaxLength(255)>
        Public Property StatusStyle1 As String
#End Region


        <MaxLength(80)>
        Public Property Unit As String
        Public Property UnitValueList As List(Of ValueListBaseDTO)

        <MaxLength(40)>
        Public Property Format As String

        Public Property EffectiveFrom As System.Nullable(Of DateTimeOffset)
        Public Property EffectiveTill As System.Nullable(Of DateTimeOffset)
        Public Property AllowAnyMethod As NullableBool

        <MaxLength(40)>
        Public Property DefaultValue As String
        Public Property DefaultValueType As DefaultValueType
        <MaxRangeDecimal(3)>
        Public Property Delay As System.Nullable(Of Decimal)
        Public Property DelayUnit As DelayUnit
        <MaxRangeDecimal(12, 0)>
        Public Property SampleLifeCycleID As System.Nullable(Of Decimal)

        <MaxLength(3)>
        Public Property AlarmOrder As String

        ''' <summary>
        ''' Sets A, B and C each carry a specs, limit and target string, and each of these holds at
        ''' most 20 characters.
        ''' </summary>
        <MaxLength(20)>
        Public Property SetASpecs As String
        <MaxLength(20)>
        Public Property SetALimit As String
        <MaxLength(20)>
        Public Property SetATarget As String

        <MaxLength(20)>
        Public Property SetBSpecs As String
        <MaxLength(20)>
        Public Property SetBLimit As String
        <MaxLength(20)>
        Public Property SetBTarget As String

        <MaxLength(20)>
        Public Property SetCSpecs As String
        <MaxLength(20)>
        Public Property SetCLimit As String
        <MaxLength(20)>
        Public Property SetCTarget As String

        <MaxLength(20)>
        Public Property ShortDescription As String

        Public Property InheritAttribute As ThreeState

        Public Property CalculationMethod As CalculationMethod

        <MaxLength(20)>
        Public Property CalculationCustomFunction As String

        Public Property LastComment As String
        ''' <summary>
        ''' Derived from LastComment rather than stored, so it is False for both null and an empty
        ''' string.
        ''' </summary>
        Public ReadOnly Property HasComments As Boolean
            Get
                Return Not String.IsNullOrEmpty(LastComment)

            End Get
        End Property

        <MaxRangeDecimal(3)>
        Public Property MinimumResults As Decimal


#Region "IHasType"
        ''' <summary>
        ''' Always ParameterDefinitionHeader, whatever the instance holds.
        ''' </summary>
        ReadOnly Property ObjectType As ObjectType Implements ISupportsVersioning.ObjectType
            Get
                Return ObjectType.ParameterDefinitionHeader
            End Get
        End Property
#End Region

        Public Overrides Function GetIdentifier() As String
            ' For example, ShortDescription "PH", ObjectVersion 1.5 and Sequence 3 give "PR: PH
            ' PRVersion: 1.5 PRSeq: 3." A null version leaves an empty gap after "PRVersion: ".
            Return $"PR: {Me.ShortDescription} PRVersion: {Me.ObjectVersion} PRSeq: {Me.Sequence}."
        End Function

        Public Overrides Function ToString() As String
            ' A null ShortDescription yields an empty string, because String.Format writes a null
            ' argument as empty.
            Return String.Format("{0}", Me.ShortDescription)
        End Function

        Property StatusDescription As String
        ''' <summary>
        ''' Implements the lifecycle Status. StatusDescription is set separately and is not derived
        ''' from it.
        ''' </summary>
        Property Status As System.Nullable(Of Decimal) Implements IDTOWithLifecycle.Status

        Public Property Active As NullableBool
        Public Overloads Property AllowModify As AllowModify

        ''' <summary>
        ''' A non-nullable key kept apart from the nullable ID and used for workspace assignment.
        ''' </summary>
        Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID
    End Class
End Namespace
