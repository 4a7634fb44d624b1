' Wraps one spec set record held in a SpecSetDTO and exposes it through ISpecSet, reading and
' writing that DTO directly rather than keeping values of its own. The identity and context fields
' (sample, parameter, group, nodes, context keys, profile, definition, version and sequence) are
' read-only. The limits, specs, deviations, target and warning settings can be set, and each
' setter stores a value only when it differs from the current one, then raises the change
' notification. Saving happens in CommitChanges, which hands the whole object to the API's
' SaveSpecSets.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Model
    Public Class SpecSet
        Inherits BaseCustomisationObject(Of SpecSetDTO)
        Implements ISpecSet

        ''' <summary>
        ''' Only code in the same assembly can create a spec set. The DTO and API go to the base
        ''' class, and every property below reads and writes that same DTO through InternalDTO.
        ''' </summary>
        Friend Sub New(aSpecSetDTO As SpecSetDTO, aApi As API.IAPI)
            MyBase.New(aSpecSetDTO, aApi)
        End Sub

        Public ReadOnly Property Sample As Decimal? Implements ISpecSet.Sample
            Get
                Return InternalDTO.Sample
            End Get
        End Property

        Public ReadOnly Property ParameterGroup As Decimal? Implements ISpecSet.ParameterGroup
            Get
                Return InternalDTO.ParameterGroup
            End Get
        End Property

        Public ReadOnly Property ParameterGroupNode As Decimal? Implements ISpecSet.ParameterGroupNode
            Get
                Return InternalDTO.ParameterGroupNode
            End Get
        End Property

        Public ReadOnly Property Parameter As Decimal? Implements ISpecSet.Parameter
            Get
                Return InternalDTO.Parameter
            End Get
        End Property

        Public ReadOnly Property ParameterNode As Decimal? Implements ISpecSet.ParameterNode
            Get
                Return InternalDTO.ParameterNode
            End Get
        End Property

        ''' <summary>
        ''' Context returns a plain Decimal, while every other numeric key in this class is
        ''' nullable.
        ''' </summary>
        Public ReadOnly Property Context As Decimal Implements ISpecSet.Context
            Get
                Return InternalDTO.Context
            End Get
        End Property

        ''' <summary>
        ''' The five context keys are strings read from the DTO's CONTEXT_KEY1 to CONTEXT_KEY5
        ''' fields.
        ''' </summary>
        Public ReadOnly Property ContextKey1 As String Implements ISpecSet.ContextKey1
            Get
                Return InternalDTO.CONTEXT_KEY1
            End Get
        End Property

        Public ReadOnly Property ContextKey2 As String Implements ISpecSet.ContextKey2
            Get
                Return InternalDTO.CONTEXT_KEY2
            End Get
        End Property

        Public ReadOnly Property ContextKey3 As String Implements ISpecSet.ContextKey3
            Get
                Return InternalDTO.CONTEXT_KEY3
            End Get
        End Property

        Public ReadOnly Property ContextKey4 As String Implements ISpecSet.ContextKey4
            Get
                Return InternalDTO.CONTEXT_KEY4
            End Get
        End Property

        Public ReadOnly Property ContextKey5 As String Implements ISpecSet.ContextKey5
            Get
                Return InternalDTO.CONTEXT_KEY5
            End Get
        End Property

        Public ReadOnly Property ParameterProfile As Decimal? Implements ISpecSet.ParameterProfile
            Get
                Return InternalDTO.ParameterProfile
            End Get
        End Property

        Public ReadOnly Property ParameterDefinition As Decimal? Implements ISpecSet.ParameterDefinition
            Get
                Return InternalDTO.ParameterDefinition
            End Get
        End Property

        Public ReadOnly Property ParameterDefinitionVersion As Decimal? Implements ISpecSet.ParameterDefinitionVersion
            Get
                Return InternalDTO.ParameterDefinitionVersion
            End Get
        End Property

        Public ReadOnly Property Version As Decimal? Implements ISpecSet.Version
            Get
                Return InternalDTO.Version
            End Get
        End Property

        Public ReadOnly Property Sequence As Decimal? Implements ISpecSet.Sequence
            Get
                Return InternalDTO.Sequence
            End Get
        End Property

        ''' <summary>
        ''' The settable numeric values are Double? rather than the Decimal? used by the read-only
        ''' keys above.
        ''' </summary>
        Public Property LowLimit As Double? Implements ISpecSet.LowLimit
            Get
                Return InternalDTO.LowLimit
            End Get
            Set(value As Double?)
                ' Nullable Equals treats two Nothing values as equal, and Nothing never equals a
                ' number. For example, with 1.5 stored, setting 1.5 again changes nothing and
                ' raises no notification, while setting 2.0 or Nothing stores the new value and
                ' notifies.
                If Not value.Equals(InternalDTO.LowLimit) Then
                    InternalDTO.LowLimit = value
                    ' The notification comes after the assignment, so a handler reading LowLimit
                    ' already sees the new value. The other numeric setters below follow the same
                    ' order.
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property LowSpec As Double? Implements ISpecSet.LowSpec
            Get
                Return InternalDTO.LowSpec
            End Get
            Set(value As Double?)
                If Not value.Equals(InternalDTO.LowSpec) Then
                    InternalDTO.LowSpec = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property LowDeviation As Double? Implements ISpecSet.LowDeviation
            Get
                Return InternalDTO.LowDeviation
            End Get
            Set(value As Double?)
                If Not value.Equals(InternalDTO.LowDeviation) Then
                    InternalDTO.LowDeviation = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property HighLimit As Double? Implements ISpecSet.HighLimit
            Get
                Return InternalDTO.HighLimit
            End Get
            Set(value As Double?)
                If Not value.Equals(InternalDTO.HighLimit) Then
                    InternalDTO.HighLimit = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property HighSpec As Double? Implements ISpecSet.HighSpec
            Get
                Return InternalDTO.HighSpec
            End Get
            Set(value As Double?)
                If Not value.Equals(InternalDTO.HighSpec) Then
                    InternalDTO.HighSpec = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property HighDeviation As Double? Implements ISpecSet.HighDeviation
            Get
                Return InternalDTO.HighDeviation
            End Get
            Set(value As Double?)
                If Not value.Equals(InternalDTO.HighDeviation) Then
                    InternalDTO.HighDeviation = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property Target As Double? Implements ISpecSet.Target
            Get
                Return InternalDTO.Target
            End Get
            Set(value As Double?)
                If Not value.Equals(InternalDTO.Target) Then
                    InternalDTO.Target = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Both relative deviations are held as strings, so no numeric check is applied to them
        ''' here.
        ''' </summary>
        Public Property RelativeLowDeviation As String Implements ISpecSet.RelativeLowDeviation
            Get
                Return InternalDTO.RelativeLowDeviation
            End Get
            Set(value As String)
                ' String.Compare is case-sensitive and culture-aware, and Nothing compares equal
                ' only to Nothing. Setting the same text again raises no notification, but a
                ' change only in letter case, such as "abc" to "ABC", is stored and notified. The
                ' remaining string setters use the same test.
                If String.Compare(value, InternalDTO.RelativeLowDeviation) <> 0 Then
                    InternalDTO.RelativeLowDeviation = value
                    Me.NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property RelativeHighDeviation As String Implements ISpecSet.RelativeHighDeviation
            Get
                Return InternalDTO.RelativeHighDeviation
            End Get
            Set(value As String)
                If String.Compare(value, InternalDTO.RelativeHighDeviation) <> 0 Then
                    InternalDTO.RelativeHighDeviation = value
                    Me.NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property Type As String Implements ISpecSet.Type
            Get
                Return InternalDTO.Type
            End Get
            Set(value As String)
                If String.Compare(value, InternalDTO.Type) <> 0 Then
                    InternalDTO.Type = value
                    Me.NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property WarningLimit As String Implements ISpecSet.WarningLimit
            Get
                Return InternalDTO.WarningLimit
            End Get
            Set(value As String)
                If String.Compare(value, InternalDTO.WarningLimit) <> 0 Then
                    InternalDTO.WarningLimit = value
                    Me.NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property WarningSpec As String Implements ISpecSet.WarningSpec
            Get
                Return InternalDTO.WarningSpec
            End Get
            Set(value As String)
                If String.Compare(value, InternalDTO.WarningSpec) <> 0 Then
                    InternalDTO.WarningSpec = value
                    Me.NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property WarningTarget As String Implements ISpecSet.WarningTarget
            Get
                Return InternalDTO.WarningTarget
            End Get
            Set(value As String)
                If String.Compare(value, InternalDTO.WarningTarget) <> 0 Then
                    InternalDTO.WarningTarget = value
                    Me.NotifyPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Being Friend Overrides, this is reached through the base class or from inside the
        ''' assembly. It passes this object, with its DTO as changed by the setters, to the API's
        ''' SaveSpecSets.
        ''' </summary>
        Friend Overrides Sub CommitChanges()
            Me.InstanceAPI.SaveSpecSets(Me)
        End Sub

    End Class
End Namespace
