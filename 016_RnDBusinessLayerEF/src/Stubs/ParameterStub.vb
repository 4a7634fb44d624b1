' Holds one parameter's settings as a stub derived from ParameterStubBase, with nullable keys,
' validation settings for three spec sets and a collection of method stubs. Most properties only
' store a value; NodeNumber and ParameterGroupNode also copy the node value they receive into
' every MethodStub currently in Methods. A Friend constructor builds the stub from a base instance
' by copying its sample, group, context and profile fields. The copying into method stubs happens
' only when a node property is set, so Methods should be assigned before the node numbers if the
' method stubs are to carry them.
Option Strict On
Option Explicit On

Namespace Stubs

    Public Class ParameterStub
        Inherits ParameterStubBase
        Implements Global.RnD.Common.Interfaces.IBaseStub

#Region "Private Fields"

        ''' <summary>
        ''' Backing store for the overridden ParameterGroupNode. It is a non-nullable Decimal, so it
        ''' reads 0 until a value with HasValue is set, and it can never hold Nothing.
        ''' </summary>
        Private mParameterGroupNode As Decimal


#End Region

#Region "Public Fields"

        Private _Parameter As Decimal?
        Private _ParameterVersion As Decimal?
        ''' <summary>
        ''' The nullable keys start as Nothing. NodeNumber reads _ParameterNode through .Value, so
        ''' this field must hold a value before NodeNumber is read.
        ''' </summary>
        Private _ParameterNode As Decimal?
        Private _ParameterDefinition As Decimal?
        Private _ParameterDefinitionVersion As Decimal?
        Private _ConfirmUid As Global.RnD.Common.Enums.NullableBool
        Private _AllowAnyMethod As Global.RnD.Common.Enums.NullableBool
        ''' <summary>
        ''' MinimumNumberOfResults and TD_INFO are plain Decimals, unlike the nullable keys around
        ''' them, so they read 0 when never assigned.
        ''' </summary>
        Private _MinimumNumberOfResults As Decimal
        Private _CalculationMethod As Global.RnD.Common.Enums.CalculationMethod
        Private _CalcCf As String
        Private _AlarmOrder As String
        Private _ValidSpecsA As Global.RnD.Common.Enums.ValidationType
        Private _ValidSpecsB As Global.RnD.Common.Enums.ValidationType
        Private _ValidSpecsC As Global.RnD.Common.Enums.ValidationType
        Private _ValidLimitA As Global.RnD.Common.Enums.ValidationType
        Private _ValidLimitB As Global.RnD.Common.Enums.ValidationType
        Private _ValidLimitC As Global.RnD.Common.Enums.ValidationType
        Private _ValidTargetA As Global.RnD.Common.Enums.ValidationType
        Private _ValidTargetB As Global.RnD.Common.Enums.ValidationType
        Private _ValidTargetC As Global.RnD.Common.Enums.ValidationType
        ''' <summary>
        ''' Each of the letters A, B and C has one Specs field plus a ValidSpecs, a ValidLimit and a
        ''' ValidTarget field. Nothing in this class ties these together or checks them against each
        ''' other.
        ''' </summary>
        Private _SpecA As Specs
        Private _SpecB As Specs
        Private _SpecC As Specs
        Private _MethodDefinition As Decimal?
        Private _MethodDefinitionVersion As Decimal?
        Private _MethodDefinitionNrMeasurements As Decimal?
        Private _LogExceptions As String
        Private _Reanalysis As Decimal?
        Private _ParameterClass As String
        Private _TD_INFO As Decimal
        Private _TD_INFO_UNIT As String
        ''' <summary>
        ''' Starts as Nothing and no collection is created here. That is why both node setters check
        ''' for Nothing before walking it.
        ''' </summary>
        Private _Methods As ICollection(Of MethodStub)
        Private _ParentModifyable As Boolean

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Leaves every field at its default. NodeNumber therefore throws if it is read before
        ''' ParameterNode or NodeNumber has been assigned.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Copies the base's sample, group, context keys and profile version, but not its node
        ''' number. ParameterGroupNode is assigned through the override below, so a base value of
        ''' Nothing leaves the group node at 0. Methods is still Nothing at this point, so nothing
        ''' is propagated to method stubs.
        ''' </summary>
        Friend Sub New(ByVal aParameterStubBase As ParameterStubBase)
            Me.SampleId = aParameterStubBase.SampleId
            Me.ParameterGroup = aParameterStubBase.ParameterGroup
            Me.ParameterGroupNode = aParameterStubBase.ParameterGroupNode
            Me.Context = aParameterStubBase.Context
            Me.ContextKey1 = aParameterStubBase.ContextKey1
            Me.ContextKey2 = aParameterStubBase.ContextKey2
            Me.ContextKey3 = aParameterStubBase.ContextKey3
            Me.ContextKey4 = aParameterStubBase.ContextKey4
            Me.ContextKey5 = aParameterStubBase.ContextKey5
            Me.ParameterProfileVersion = aParameterStubBase.ParameterProfileVersion
        End Sub

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' Exposes this stub's ParameterNode through the base's non-nullable Decimal contract,
        ''' keeping the two in step in both directions.
        ''' </summary>
        Public Overrides Property NodeNumber As Decimal
            Get
                ' Nullable(Of Decimal).Value throws InvalidOperationException when ParameterNode
                ' has no value, for example on a stub fresh from either constructor.
                Return Me.ParameterNode.Value
            End Get
            Set(ByVal value As Decimal)
                ' Storing into ParameterNode first keeps NodeNumber and ParameterNode identical.
                ' Setting NodeNumber to 42 makes both read 42.
                Me.ParameterNode = value
                If Me.Methods IsNot Nothing Then
                    ' Each method stub present now receives the same node. Setting 42 with two
                    ' stubs in Methods leaves both with ParameterNode 42; stubs added to Methods
                    ' later are not updated.
                    For Each lMethodStub As MethodStub In Me.Methods
                        lMethodStub.ParameterNode = value
                    Next
                End If
            End Set
        End Property

        ''' <summary>
        ''' The getter widens the stored Decimal to Decimal?, so the result always has HasValue True
        ''' and is 0 before any value has been set.
        ''' </summary>
        Public Overrides Property ParameterGroupNode As Decimal?
            Get
                Return mParameterGroupNode
            End Get
            Set(ByVal value As Decimal?)
                ' A Nothing value is ignored rather than stored. The previous group node remains
                ' and the method stubs are not touched, so the group node cannot be cleared
                ' through this setter.
                If value.HasValue Then
                    mParameterGroupNode = value.Value
                    If Me.Methods IsNot Nothing Then
                        ' Every method stub in Methods at this moment gets the new group node. A
                        ' group node of 7 set on a stub with three methods gives all three a
                        ' ParameterGroupNode of 7.
                        For Each lMethodStub As MethodStub In Me.Methods
                            lMethodStub.ParameterGroupNode = value.Value
                        Next
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' From here on, each property only stores and returns its own field, with no checks and no
        ''' propagation into Methods.
        ''' </summary>
        Public Property Parameter As Decimal?
            Get
                Return _Parameter
            End Get
            Set(value As Decimal?)
                _Parameter = value
            End Set
        End Property

        Public Property ParameterVersion As Decimal?
            Get
                Return _ParameterVersion
            End Get
            Set(value As Decimal?)
                _ParameterVersion = value
            End Set
        End Property

        Public Property ParameterNode As Decimal?
            Get
                Return _ParameterNode
            End Get
            Set(value As Decimal?)
                _ParameterNode = value
            End Set
        End Property

        Public Property ParameterDefinition As Decimal?
            Get
                Return _ParameterDefinition
            End Get
            Set(value As Decimal?)
                _ParameterDefinition = value
            End Set
        End Property

        Public Property ParameterDefinitionVersion As Decimal?
            Get
                Return _ParameterDefinitionVersion
            End Get
            Set(value As Decimal?)
                _ParameterDefinitionVersion = value
            End Set
        End Property

        Public Property ConfirmUid As Global.RnD.Common.Enums.NullableBool
            Get
                Return _ConfirmUid
            End Get
            Set(value As Global.RnD.Common.Enums.NullableBool)
                _ConfirmUid = value
            End Set
        End Property

        Public Property AllowAnyMethod As Global.RnD.Common.Enums.NullableBool
            Get
                Return _AllowAnyMethod
            End Get
            Set(value As Global.RnD.Common.Enums.NullableBool)
                _AllowAnyMethod = value
            End Set
        End Property

        Public Property MinimumNumberOfResults As Decimal
            Get
                Return _MinimumNumberOfResults
            End Get
            Set(value As Decimal)
                _MinimumNumberOfResults = value
            End Set
        End Property

        Public Property CalculationMethod As Global.RnD.Common.Enums.CalculationMethod
            Get
                Return _CalculationMethod
            End Get
            Set(value As Global.RnD.Common.Enums.CalculationMethod)
                _CalculationMethod = value
            End Set
        End Property

        Public Property CalcCf As String
            Get
                Return _CalcCf
            End Get
            Set(value As String)
                _CalcCf = value
            End Set
        End Property

        Public Property AlarmOrder As String
            Get
                Return _AlarmOrder
            End Get
            Set(value As String)
                _AlarmOrder = value
            End Set
        End Property

        Public Property ValidSpecsA As Global.RnD.Common.Enums.ValidationType
            Get
                Return _ValidSpecsA
            End Get
            Set(value As Global.RnD.Common.Enums.ValidationType)
                _ValidSpecsA = value
            End Set
        End Property

        Public Property ValidSpecsB As Global.RnD.Common.Enums.ValidationType
            Get
                Return _ValidSpecsB
            End Get
            Set(value As Global.RnD.Common.Enums.ValidationType)
                _ValidSpecsB = value
            End Set
        End Property

        Public Property ValidSpecsC As Global.RnD.Common.Enums.ValidationType
            Get
                Return _ValidSpecsC
            End Get
            Set(value As Global.RnD.Common.Enums.ValidationType)
                _ValidSpecsC = value
            End Set
        End Property

        Public Property ValidLimitA As Global.RnD.Common.Enums.ValidationType
            Get
                Return _ValidLimitA
            End Get
            Set(value As Global.RnD.Common.Enums.ValidationType)
                _ValidLimitA = value
            End Set
        End Property

        Public Property ValidLimitB As Global.RnD.Common.Enums.ValidationType
            Get
                Return _ValidLimitB
            End Get
            Set(value As Global.RnD.Common.Enums.ValidationType)
                _ValidLimitB = value
            End Set
        End Property

        Public Property ValidLimitC As Global.RnD.Common.Enums.ValidationType
            Get
                Return _ValidLimitC
            End Get
            Set(value As Global.RnD.Common.Enums.ValidationType)
                _ValidLimitC = value
            End Set
        End Property

        Public Property ValidTargetA As Global.RnD.Common.Enums.ValidationType
            Get
                Return _ValidTargetA
            End Get
            Set(value As Global.RnD.Common.Enums.ValidationType)
                _ValidTargetA = value
            End Set
        End Property

        Public Property ValidTargetB As Global.RnD.Common.Enums.ValidationType
            Get
                Return _ValidTargetB
            End Get
            Set(value As Global.RnD.Common.Enums.ValidationType)
                _ValidTargetB = value
            End Set
        End Property

        Public Property ValidTargetC As Global.RnD.Common.Enums.ValidationType
            Get
                Return _ValidTargetC
            End Get
            Set(value As Global.RnD.Common.Enums.ValidationType)
                _ValidTargetC = value
            End Set
        End Property

        Public Property SpecA As Specs
            Get
                Return _SpecA
            End Get
            Set(value As Specs)
                _SpecA = value
            End Set
        End Property

        Public Property SpecB As Specs
            Get
                Return _SpecB
            End Get
            Set(value As Specs)
                _SpecB = value
            End Set
        End Property

        Public Property SpecC As Specs
            Get
                Return _SpecC
            End Get
            Set(value As Specs)
                _SpecC = value
            End Set
        End Property

        Public Property MethodDefinition As Decimal?
            Get
                Return _MethodDefinition
            End Get
            Set(value As Decimal?)
                _MethodDefinition = value
            End Set
        End Property

        Public Property MethodDefinitionVersion As Decimal?
            Get
                Return _MethodDefinitionVersion
            End Get
            Set(value As Decimal?)
                _MethodDefinitionVersion = value
            End Set
        End Property

        Public Property MethodDefinitionNrMeasurements As Decimal?
            Get
                Return _MethodDefinitionNrMeasurements
            End Get
            Set(value As Decimal?)
                _MethodDefinitionNrMeasurements = value
            End Set
        End Property

        Public Property LogExceptions As String
            Get
                Return _LogExceptions
            End Get
            Set(value As String)
                _LogExceptions = value
            End Set
        End Property

        Public Property Reanalysis As Decimal?
            Get
                Return _Reanalysis
            End Get
            Set(value As Decimal?)
                _Reanalysis = value
            End Set
        End Property

        Public Property ParameterClass As String
            Get
                Return _ParameterClass
            End Get
            Set(value As String)
                _ParameterClass = value
            End Set
        End Property

        Public Property TD_INFO As Decimal
            Get
                Return _TD_INFO
            End Get
            Set(value As Decimal)
                _TD_INFO = value
            End Set
        End Property

        Public Property TD_INFO_UNIT As String
            Get
                Return _TD_INFO_UNIT
            End Get
            Set(value As String)
                _TD_INFO_UNIT = value
            End Set
        End Property

        ''' <summary>
        ''' Replacing the collection does not push the current NodeNumber or ParameterGroupNode into
        ''' the new method stubs. Set those properties again afterwards if the methods must match
        ''' this parameter.
        ''' </summary>
        Public Property Methods As ICollection(Of MethodStub)
            Get
                Return _Methods
            End Get
            Set(value As ICollection(Of MethodStub))
                _Methods = value
            End Set
        End Property

        ''' <summary>
        ''' Stored only; no code in this class reads it.
        ''' </summary>
        Public Property ParentModifyable As Boolean
            Get
                Return _ParentModifyable
            End Get
            Set(value As Boolean)
                _ParentModifyable = value
            End Set
        End Property

#End Region

    End Class

End Namespace
