' Serves as a generic base for layout configurations, keeping a default-constructed T as the
' layout source whose members describe the layout's columns. Helper objects for attributes,
' locations, info fields, method cells and buttons are created on first read from the same Session
' and reused afterwards. Subclasses supply the layout type, editability, default-sort flag and the
' column list. GetStandardProperties renumbers that list before exposing it, GetPropertyMetadata
' turns a lambda reading a LayoutSource member into a column description, and GetDisplayType maps
' a cell type to a display type.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Layout
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.DTO
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF

Namespace Layout
    ''' <summary>
    ''' T needs a parameterless constructor because the constructor creates the layout source with
    ''' New T, and subclass column lambdas read members of that instance.
    ''' </summary>
    Public MustInherit Class GenericLayoutConfiguration(Of T As {New, Global.RnD.Common.Interfaces.BaseDTO})
        Inherits SessionObject
        Implements ILayoutConfiguration
#Region "Variables"

        Private _LayoutSource As T
        ''' <summary>
        ''' These hold the helper objects exposed by the properties below; each stays Nothing until
        ''' its property is first read.
        ''' </summary>
        Private mAttributes As Attributes
        Private mLocations As EF.Location.LocationType
        Private mInfoFields As EF.InfoProfile.InfoProfileInfoFields
        Private mMethodCells As EF.MethodDefinition.MethodDefinitions
        Private mLayoutButtonsFactory As LayoutButtonsFactory
        ''' <summary>
        ''' Filled by a subclass's PropertyMetadata on first read.
        ''' </summary>
        Protected mPropertyMetadata As List(Of PropertyMetadataDTO)
        ''' <summary>
        ''' Filled by a subclass that overrides SupportedColumnOptions; Nothing otherwise.
        ''' </summary>
        Protected mSupportedColumnOptions As Dictionary(Of AssignableToLayout, ColumnConfigurationOption())

#End Region

#Region "Constructor"

        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
            ' The source is assigned in the base constructor, so it is already set when a subclass
            ' constructor or its PropertyMetadata reads LayoutSource.
            LayoutSource = New T
        End Sub

#End Region

#Region "Properties"

        Protected Property LayoutSource As T
            Get
                Return _LayoutSource
            End Get
            Set(value As T)
                _LayoutSource = value
            End Set
        End Property

        Protected ReadOnly Property Attributes As Attributes
            Get
                ' The helper is built on first access with this object's Session and returned
                ' unchanged on later reads; the next four properties follow the same pattern.
                If mAttributes Is Nothing Then
                    mAttributes = New Attributes(Session)
                End If
                Return mAttributes
            End Get
        End Property

        Protected ReadOnly Property Locations As EF.Location.LocationType
            Get
                If mLocations Is Nothing Then
                    mLocations = New EF.Location.LocationType(Session)
                End If

                Return mLocations
            End Get
        End Property

        Protected ReadOnly Property InfoFields As EF.InfoProfile.InfoProfileInfoFields
            Get
                If mInfoFields Is Nothing Then
                    mInfoFields = New EF.InfoProfile.InfoProfileInfoFields(Session)
                End If

                Return mInfoFields
            End Get
        End Property


        Protected ReadOnly Property MethodCells As EF.MethodDefinition.MethodDefinitions
            Get
                If mMethodCells Is Nothing Then
                    mMethodCells = New EF.MethodDefinition.MethodDefinitions(Session)
                End If

                Return mMethodCells
            End Get
        End Property

        Protected ReadOnly Property LayoutButtonsFactory As LayoutButtonsFactory
            Get
                If mLayoutButtonsFactory Is Nothing Then
                    mLayoutButtonsFactory = New LayoutButtonsFactory(Session)
                End If
                Return mLayoutButtonsFactory
            End Get
        End Property

        ''' <summary>
        ''' This value is also the key GetSupportedButtonConfigurations passes to the button
        ''' factory.
        ''' </summary>
        Public MustOverride ReadOnly Property LayoutType As LayoutType Implements ILayoutConfiguration.LayoutType

        Public MustOverride ReadOnly Property Editable As Boolean Implements ILayoutConfiguration.Editable

        Public MustOverride ReadOnly Property HasDefaultSort As Boolean Implements ILayoutConfiguration.HasDefaultSort

        ''' <summary>
        ''' Nothing unless a subclass sets the options per assignable element kind.
        ''' </summary>
        Public Overridable ReadOnly Property SupportedColumnOptions As Dictionary(Of AssignableToLayout, ColumnConfigurationOption()) Implements ILayoutConfiguration.SupportedColumnOptions
            Get
                Return mSupportedColumnOptions
            End Get
        End Property

        ''' <summary>
        ''' The standard columns of the layout, in their display order.
        ''' </summary>
        Protected MustOverride ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)

#End Region

        ''' <summary>
        ''' The standard columns with their sequences numbered in list order.
        ''' </summary>
        Public Function GetStandardProperties() As IQueryable(Of PropertyMetadataDTO) Implements ILayoutConfiguration.GetStandardProperties
            ' The list is used as PropertyMetadata returns it, without a copy, so any change the
            ' calculator makes also applies to a list the subclass keeps in mPropertyMetadata.
            Dim lProperties As List(Of PropertyMetadataDTO) = PropertyMetadata
            SequenceCalculator.VerifyAndUpdateSequences(lProperties, True)
            Return lProperties.AsQueryable()
        End Function

        Public Function GetSupportedButtonConfigurations() As IQueryable(Of PropertyMetadataDTO) Implements ILayoutConfiguration.GetSupportedButtonConfigurations
            ' The buttons offered depend only on the subclass's LayoutType, with the factory
            ' created lazily on this first call.
            Return LayoutButtonsFactory.GetSupportedButtons(LayoutType)
        End Function

        ''' <summary>
        ''' Describes the LayoutSource member that aProperty reads (e.g. Function() LayoutSource.Comment):
        ''' its name, its type (a nullable type by its underlying type) and the column it is shown in.
        ''' </summary>
        Protected Function GetPropertyMetadata(Of TProperty)(aProperty As Expression(Of Func(Of TProperty)),
                                                             Optional columnType As LayoutColumnType = LayoutColumnType.StandardProperty,
                                                             Optional columnId As LayoutColumnId = LayoutColumnId.AnyTp,
                                                             Optional columnIdSelector As String = Nothing,
                                                             Optional columnTypeSelector As String = Nothing,
                                                             Optional includedInLayout As IncludedInLayout = IncludedInLayout.Optional,
                                                             Optional displayType As DisplayType = DisplayType.Undefined) As PropertyMetadataDTO
            ' For Function() LayoutSource.Comment the body is the member read itself, which
            ' carries the member name used below.
            Dim lBody As Expression = aProperty.Body
            ' A value-type member read as Object arrives wrapped in a Convert.
            If TypeOf lBody Is UnaryExpression Then lBody = DirectCast(lBody, UnaryExpression).Operand
            ' A body that is not a member access, such as a method call or a constant, yields
            ' Nothing here and is rejected.
            Dim lMember As MemberExpression = TryCast(lBody, MemberExpression)
            If lMember Is Nothing Then
                Throw New ArgumentException("The expression must read a member of the layout source.", NameOf(aProperty))
            End If
            ' GetUnderlyingType returns Nothing for non-nullable types, so the If falls back to
            ' TProperty: Nullable(Of Date) gives "DateTime", Integer gives "Int32", String gives
            ' "String".
            Dim lType As Type = If(Nullable.GetUnderlyingType(GetType(TProperty)), GetType(TProperty))
            ' Name is the last member only, so LayoutSource.Owner.Name would be stored as "Name".
            ' The enum values are stored through GetDescription, and Mandatory is True only when
            ' includedInLayout is IncludedInLayout.Mandatory.
            Return New PropertyMetadataDTO With {
                .Name = lMember.Member.Name,
                .Type = lType.Name,
                .ColumnType = columnType.GetDescription(),
                .ColumnId = columnId.GetDescription(),
                .ColumnIdSelector = columnIdSelector,
                .ColumnTypeSelector = columnTypeSelector,
                .Mandatory = includedInLayout = IncludedInLayout.Mandatory,
                .DisplayType = displayType
            }
        End Function

        ''' <summary>
        ''' Translates a cell type into a grid display type; LinkedDoc and WebLink both become
        ''' hyperlink displays.
        ''' </summary>
        Protected Function GetDisplayType(aType As CellType) As DisplayType
            Select Case aType
                Case CellType.DropDownList
                    Return DisplayType.DropDownListBox
                Case CellType.LinkedDoc
                    Return DisplayType.Hyperlink
                Case CellType.FixedTextBox
                    Return DisplayType.FixedText
                Case CellType.RichTextBox
                    Return DisplayType.RichTextBox
                Case CellType.CheckBox
                    Return DisplayType.CheckBox
                Case CellType.InfoField
                    Return DisplayType.InfoField
                ' MultiLineEditBox gets the same EditField result that the Case Else gives to
                ' every unlisted cell type.
                Case CellType.MultiLineEditBox
                    Return DisplayType.EditField
                Case CellType.WebLink
                    Return DisplayType.HyperLink
                Case CellType.Image
                    Return DisplayType.Image
                Case Else
                    Return DisplayType.EditField
            End Select
        End Function

    End Class
End Namespace
