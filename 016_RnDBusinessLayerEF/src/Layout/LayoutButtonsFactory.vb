' Builds metadata for extra button columns that a layout type supports. At present it only adds
' the documents button, for the layout types listed in mDocumentsButtons. The buttons are returned
' as a queryable over an in-memory list.
Imports System.Resources
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace Layout
Partial Public Class LayoutButtonsFactory
    Inherits SessionObject

    ''' <summary>
    ''' The layouts whose rows carry HasDocumentsInInfofield (sample, request, specification,
    ''' worksheet and plate headers), the property the documents button reads.
    ''' </summary>
    Private Shared ReadOnly mDocumentsButtons As LayoutType() = {LayoutType.SampleList, LayoutType.RequestList, LayoutType.SpecificationList, LayoutType.WorkSheetList, LayoutType.PlateList}

    Public Sub New(aSession As Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
        MyBase.New(aSession)
    End Sub

    Public Function GetSupportedButtons(layoutType As LayoutType) As IQueryable(Of PropertyMetadataDTO)
        Dim listOfButtons As New List(Of PropertyMetadataDTO)
        ' Any other layout type gets an empty queryable, never Nothing.
        If mDocumentsButtons.Contains(layoutType) Then
            listOfButtons.Add(GetDocumentButtonConfiguration())
        End If
        Return listOfButtons.AsQueryable()
    End Function

    Private Function GetDocumentButtonConfiguration() As PropertyMetadataDTO
        ' The button caption is looked up under the key "Documents" with the resource manager,
        ' which uses the current UI culture.
        Dim resource As ResourceManager = GetResource("Resource")
        Return New PropertyMetadataDTO() With {
            .Name = resource.GetString("Documents"),
            .Type = "Button",
            .Mandatory = False,
            .ColumnId = LayoutColumnId.ButtonTp.GetDescription(),
            .ColumnType = LayoutColumnType.Button.GetDescription(),
            .ColumnTypeSelector = LayoutButtonTypes.DocumentsButton.GetDescription()
        }
    End Function
End Class
End Namespace
