Imports RnD.Common
Imports RnD.API
Imports RnD.Model
Imports System.Collections.Generic
Imports RnD.Model.EF

Namespace Model.Belmebex
    ''' <summary>
    ''' The data lives in the three properties below, not in a DTO. Each one stays Nothing until it
    ''' is assigned.
    ''' </summary>
    Public Class BillOfMaterial
            Inherits CustomizationObject(Of BusinessLayer.Interfaces.Model.BillOfMaterialFullDTO, RndvBomItem)
            Implements IBillOfMaterial
            'NOTE: RndvBomItem was used for the EntityType just because it was by default the pick for the DPL

            Public Sub New()
            End Sub

            ''' <summary>
            ''' This override does nothing, so edits to the header, items or info field are not
            ''' passed on from here.
            ''' </summary>
            Friend Overrides Sub CommitChanges()

            End Sub


            Public Property BomHeader As BomHeader Implements IBillOfMaterial.BomHeader

            Public Property BomItems As List(Of BomItem) Implements IBillOfMaterial.BomItems

            Public Property BomInfoField As BomInfoField Implements IBillOfMaterial.BomInfoField

        End Class

End Namespace
