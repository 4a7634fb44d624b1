' Represents a data language by ID, short description and description, with a selection flag that
' callers may toggle. ID and descriptions are read-only after construction, and ObjectType always
' reports DataLanguage. The API reference can be replaced later through SetAPIInstance.
Imports RnD.API
Imports RnD.Common.Enums

Namespace Model
    ''' <summary>
    ''' Represents a Data Language 
    ''' </summary>
    ''' <remarks></remarks>
    Public Class DataLanguage
        Implements IDataLanguage
        Private API As IAPI
        Public ReadOnly Property ID() As Nullable(Of Decimal) Implements IDataLanguage.ID
        Public ReadOnly Property ShortDescription() As String Implements IDataLanguage.ShortDescription
        Public ReadOnly Property Description() As String Implements IDataLanguage.Description
        Public Property IsSelected() As Boolean Implements IDataLanguage.IsSelected
        Public ReadOnly Property ObjectType As ObjectType Implements IDataLanguage.ObjectType
            Get
                Return ObjectType.DataLanguage
            End Get
        End Property

        ''' <summary>
        ''' Only the API and ID are required; the descriptions default to Nothing and the language
        ''' starts unselected.
        ''' </summary>
        Public Sub New(aApi As IAPI, aID As [Decimal]?, Optional aShortDescription As String = Nothing,
            Optional aDescription As String = Nothing, Optional aIsSelected As Boolean = False)
            Me.API = aApi
            Me.ID = aID
            Me.ShortDescription = aShortDescription
            Me.Description = aDescription
            Me.IsSelected = aIsSelected
        End Sub

        ''' <summary>
        ''' Replaces the stored API reference, serving as the ICustomizationObject member.
        ''' </summary>
        Public Sub SetAPIInstance(aApi As IAPI) Implements ICustomizationObject.SetAPIInstance
            Me.API = aApi
        End Sub
    End Class

End Namespace
