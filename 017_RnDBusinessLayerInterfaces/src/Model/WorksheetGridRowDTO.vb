Imports RnD.Common.Enums

Namespace Model
''' <summary>
''' DTO used for serialization/deserialization over OData/REST regarding Work Order Instance.
''' </summary>
''' <remarks>Includes definition for Samples and Info Cards.</remarks>
Public Class WorksheetGridRowDTO
    Inherits WorksheetFullDTO
    ''' <summary>
    ''' Defaults to True, so a row that never sets the flag is treated as one to save.
    ''' </summary>
    Public Property ShouldSaveChanges As Boolean = True
End Class
End Namespace
