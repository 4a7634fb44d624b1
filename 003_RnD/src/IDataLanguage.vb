''' <summary>
''' Read-only data language record with a nullable ID, two descriptions, a selection flag and an
''' ObjectType, extending IStandardCustomizationObject.
''' </summary>
Public Interface IDataLanguage : Inherits Model.IStandardCustomizationObject
    ReadOnly Property ID() As Nullable(Of Decimal)
    ReadOnly Property ShortDescription() As String
    ReadOnly Property Description() As String
    ReadOnly Property IsSelected() As Boolean
    ReadOnly Property ObjectType() As Common.Enums.ObjectType
End Interface
