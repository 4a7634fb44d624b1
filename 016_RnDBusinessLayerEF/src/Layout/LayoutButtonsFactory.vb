Imports System.Resources
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace Layout
Partial Public Class LayoutButtonsFactory
    Inherits SessionObject

    ''' <summary>
    ''' Returns an empty query for layout types not in mDocumentsButtons. The documents button is
    ''' the only button offered, and it appears at most once.
    ''' </summary>
    Public Function GetSupportedButtons(layoutType As LayoutType) As IQueryable(Of PropertyMetadataDTO)
        Dim listOfButtons As New List(Of PropertyMetadataDTO)
        If mDocumentsButtons.Contains(layoutType) Then
            listOfButtons.Add(GetDocumentButtonConfiguration())
        End If
        Return listOfButtons.AsQueryable()
    End Function

    Private Function GetDocumentButtonConfiguration() As PropertyMetadataDTO
        ' The label comes from the "Resource" strings, while the column ids come from enum
        ' descriptions.
        Dim resource As ResourceManager = GetResource("Resource")
        Return New PropertyMetadataDTO() With {
            .Name = resource.GetString("Documents"),
            .Type = "Button",
            .Mandatory = False,
            .ColumnId = LayoutColumnId.Documents.GetDescription(),
            .ColumnType = LayoutColumnType.Button.GetDescription(),
            .ColumnTypeSelector = LayoutButtonTypes.Documents.GetDescription()
        }
    End Function
End Class
End Namespace
