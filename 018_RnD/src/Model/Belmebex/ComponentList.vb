' Settable holder for a list of components together with an optional infofield id and version,
' both nullable decimals.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports Newtonsoft.Json
Imports RnD.BusinessLayer.Interfaces
Imports RnD.API

Namespace Model.Belmebex
Public Class ComponentList
    Implements IComponentList

    Public Property Components As List(Of Component) Implements IComponentList.Components
    Public Property InfofieldId As Decimal? Implements IComponentList.InfofieldId
    Public Property InfofieldVersion As Decimal? Implements IComponentList.InfofieldVersion
End Class
End Namespace
