' Holds the data for one info card as a plain set of properties, with no logic beyond storage. It
' implements ISavableStub through ErrorContainer, NodeNumber and ModifyFlag; NodeNumber reads and
' writes a private field, while every other property is auto-implemented. Instances can only be
' created from inside the same assembly.
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
#Region "Imports"

Imports RnD.BusinessLayer.EF.Stubs.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces

#End Region

Namespace Stubs

    Public Class InfoCardStub
        Implements ISavableStub

#Region "Private fields"

        ''' <summary>
        ''' Backing store for NodeNumber and used by nothing else in the class, so the property
        ''' passes values through unchanged and unchecked.
        ''' </summary>
        Private _InfoCardNode As Decimal
#End Region

#Region "Constructor"

        ''' <summary>
        ''' Friend limits construction to this assembly, so callers elsewhere must be handed
        ''' instances rather than create them.
        ''' </summary>
        Friend Sub New()
        End Sub

#End Region

#Region "Properties"

        Public Property ErrorContainer As ErrorContainer Implements ISavableStub.ErrorContainer

        Public Property NodeNumber As Decimal Implements ISavableStub.NodeNumber
            Get
                Return _InfoCardNode
            End Get
            Set(value As Decimal)
                _InfoCardNode = value
            End Set
        End Property
        Public Property ModifyFlag As ModifyFlag Implements ISavableStub.ModifyFlag

        ''' <summary>
        ''' Non-nullable Decimal properties such as ID default to 0 when never set, while the
        ''' Decimal? ones such as InfoProfileVersion start as Nothing, so only the latter can tell
        ''' an absent value from zero.
        ''' </summary>
        Public Property ID As Decimal

        Public Property InfoProfileVersion As Decimal?

        Public Property Description As String

        Public Property ShortDescription As String

        Public Property WinSizeX As Decimal

        Public Property WinSizeY As Decimal

        Public Property IsProtected As ThreeState

        Public Property IsHidden As ThreeState

        Public Property IsManuallyAdded As NullableBool

        Public Property NextInfoField As Decimal?

        Public Property InfoCardClass As String

        Public Property ImageLink As String

        Public Property LogHistory As NullableBool

        Public Property Lifecycle As Decimal?

        Public Property LifeCycleVersion As Decimal?

        Public Property Status As Decimal?

        Public Property IsActive As NullableBool

        Public Property AllowModify As AllowModify
        Public Property FrequencyType As FrequencyType
        Public Property FrequencyUnit As String
        Public Property FrequencyValue As Decimal
        Public Property InvertFrequency As NullableBool
        Public Property LastScheduled As DateTimeOffset?
        Public Property LastCount As Decimal
        Public Property LastValue As String
        Public Property ParentParentId As Decimal
        Public Property ParentId As Decimal
        Public Property ParentShortDescription As String
        Public Property ParentVersion As Decimal
        Public Property ParentTemplate As Decimal
        Public Property ParentTemplateVersion As Decimal
        Public Property ParentContext As Decimal
        Public Property Sequence As Decimal?
        Public Property DisplayTitle As String

        ''' <summary>
        ''' DTO for use in RESTful API spreadsheet call
        ''' </summary>
        ''' <returns>SpreadSheetDTO</returns>
        Public Property SpreadSheet As SpreadSheetDTO

        Public Property ExecutionStartDate As DateTimeOffset?
        Public Property ExecutionEndDate As DateTimeOffset?
        Public Property StepStatus As Decimal?

        ''' <summary>
        ''' Global makes the name resolve from the root namespace, so nothing nested under the
        ''' current namespace can shadow this enum.
        ''' </summary>
        Public Property AccessRight As Global.RnD.Common.Enums.AccessRight
        Public Property OverridableParentView As IHasLanguageEntity

#End Region

    End Class

End Namespace
