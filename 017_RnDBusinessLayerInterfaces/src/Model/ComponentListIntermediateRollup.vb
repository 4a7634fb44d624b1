' Collects IntermadiateComponents entries, each pairing a GUID and an optional quantity with a
' component list and a bill-of-materials explosion item. The constructor creates both lists, so
' they start empty rather than Nothing.
Namespace Model
Public Class ComponentListIntermediateRollup
    Public Intermadiates As List(Of IntermadiateComponents)
    Public CurrentLevelComponents As List(Of IntermadiateComponents)
    Public Sub New()
        Intermadiates = New List(Of IntermadiateComponents)
        CurrentLevelComponents = New List(Of IntermadiateComponents)
    End Sub
End Class
Public Class IntermadiateComponents
    ''' <summary>
    ''' ReadOnly, so it is set once in the constructor and stays fixed, unlike the other public
    ''' fields.
    ''' </summary>
    Public ReadOnly GUID As String
    Public Quantity As Decimal?
    Public ComponentList As ComponentListFullDTO
    Public BomExplosionItem As BillOfMaterialExplosionItemDTO
    Public Sub New(aGUID As String, aQuantity As Decimal?, aComponentList As ComponentListFullDTO, aBomExplosionItem As BillOfMaterialExplosionItemDTO)
        GUID = aGUID
        Quantity = aQuantity
        ComponentList = aComponentList
        BomExplosionItem = aBomExplosionItem
    End Sub
End Class
End Namespace
