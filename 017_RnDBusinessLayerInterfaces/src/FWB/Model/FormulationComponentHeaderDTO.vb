' Header record for one formulation component, built on a quantity-calculator base and serialized
' with Newtonsoft.Json; it exposes an id, version and sequence through shared interfaces, plus an
' identifier and optional parent identifier.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports Newtonsoft.Json

Namespace FWB.Model
    Public Class FormulationComponentHeaderDTO : Inherits FWBQuantityCalculatorHandlerWithBase : Implements IHasId, IDTOWithSequence, ISupportsVersioning
        ''' <summary>
        ''' One property answers both IHasId.ID and ISupportsVersioning.ObjectId, so the versioning
        ''' object id always equals ID.
        ''' </summary>
        Public Property ID As Decimal? Implements IHasId.ID, ISupportsVersioning.ObjectId
        Public Property ObjectVersion As Decimal? Implements ISupportsVersioning.ObjectVersion

        Public Property ShortDescription As String
        Public Property Description As String
        Public Property Identifier As Decimal
        Public Property ParentIdentifier As Decimal?
        Public Property Sequence As Decimal? Implements IDTOWithSequence.Sequence
        ''' <summary>
        ''' The component's place in its list (ORDER_NUMBER); Nothing sorts first.
        ''' </summary>
        Public Property OrderNumber As Decimal?
        ''' <summary>
        ''' Set to "F.3" during construction, including the JsonConstructor path, so it keeps that
        ''' value unless the incoming JSON supplies one.
        ''' </summary>
        Public Property Format As String = "F.3"
        Public Property Declared As Boolean
        ''' <summary>
        ''' Never written or read by Newtonsoft.Json.
        ''' </summary>
        <JsonIgnore()>
        <PreventCustomExport()>
        Public Property LogHistory As NullableBool
        Public Property InfoCard As Decimal
        Public Property InfoCardNode As Decimal
        Public Property InfoFieldNode As Decimal

        <JsonConstructor>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Has no initializer, so it returns the enum's default value unless a derived class
        ''' overrides it.
        ''' </summary>
        Public Overridable ReadOnly Property ObjectType As ObjectType Implements ISupportsVersioning.ObjectType
        <PreventCustomExport()>
        <IgnoreCompare>
        Public Property AddedByUser As Boolean
    End Class
End Namespace
