' Wraps a material DTO for the business layer. Most properties read straight from the DTO, while
' Description can be edited and raises a change notification when it does. Attributes are loaded
' on first read from the material attribute headers and wrapped with this material as parent. The
' wrappers stay cached until the number of matching rows tracked by the context stops matching the
' cache. Committing hands the whole object to the material procedures for update.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Model.EF
Imports RnD.API
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.API.Procedures
Imports RnD.Common.Enums
Imports RnD.Utilities

Namespace Model
Public Class Material
    Inherits CustomizationObject(Of MaterialDTO, RndvMaterial)
    Implements IMaterial

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(ByVal aMaterialDTO As MaterialDTO, ByVal aApi As IAPI)
        MyBase.New(aMaterialDTO, aApi)
    End Sub


    Public ReadOnly Property BaseConvFactor As Decimal? Implements IMaterial.BaseConvFactor
        Get
            Return InternalDTO.BaseConvFactor
        End Get
    End Property

    Public ReadOnly Property BaseToUnit As String Implements IMaterial.BaseToUnit
        Get
            Return InternalDTO.BaseToUnit
        End Get
    End Property

    Public ReadOnly Property BaseUom As String Implements IMaterial.BaseUom
        Get
            Return InternalDTO.BaseUom
        End Get
    End Property


    ''' <summary>
    ''' Defaults to True.
    ''' </summary>
    Public Property DataLayerSyncronizationEnabled As Boolean = True Implements IMaterial.DataLayerSyncronizationEnabled

    Public ReadOnly Property ID As Decimal? Implements IMaterial.ID
        Get
            Return InternalDTO.ID
        End Get
    End Property

    Public ReadOnly Property DateImported As DateTimeOffset? Implements IMaterial.DateImported
        Get
            Return InternalDTO.DateImported
        End Get
    End Property

    ''' <summary>
    ''' Nothing means the attribute wrappers have not been built yet or were reset.
    ''' </summary>
    Private mAttributes As IReadOnlyCollection(Of IAttribute) = Nothing
    Public ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute) Implements IMaterial.Attributes
        Get
            ' Checks the cache against rows already tracked in the context's Local set, without
            ' querying the database. For example, 3 cached wrappers but 4 tracked rows whose MA
            ' equals this ID forces a rebuild. ID must have a value here, or .Value throws.
            If mAttributes IsNot Nothing Then
                Dim lNumberInDb As Integer = (From x In Context.RndvMaterialAu.Local Where x.MA = Me.ID.Value).Count
                If lNumberInDb <> mAttributes.Count Then
                    ResetAttributeCache()
                End If
            End If
            If mAttributes Is Nothing Then
                ' A missing or empty attribute list is fetched again. The initial DTO gets a deep
                ' copy, so it does not share the list instance with the working DTO.
                If InternalDTO.Attributes Is Nothing OrElse Not InternalDTO.Attributes.Any Then
                    Dim lAttributes = InstanceAPI.BusinessObjectFactory.Belmebex.MaterialAttributes.GetHeaders(InternalDTO.ID).ToList
                    InternalDTO.Attributes = lAttributes
                    InitialInternalDTO.Attributes = GetDeepCopy(Of List(Of AttributeDTO))(lAttributes)
                End If
                ' Each wrapper is created with this material as its parent and with the current
                ' API.
                mAttributes = CType(WrapperConverter.GetAttributes(Of RndvMaterialAu)(InternalDTO.Attributes, API, Me), IReadOnlyCollection(Of IAttribute))
            End If
            Return mAttributes
        End Get
    End Property


    Public ReadOnly Property MaterialSource As String Implements IMaterial.MaterialSource
        Get
            Return InternalDTO.MaterialSource
        End Get
    End Property

    Public ReadOnly Property MaterialValue As String Implements IMaterial.MaterialValue
        Get
            Return InternalDTO.MaterialValue
        End Get
    End Property

    Public Property Description As String Implements IMaterial.Description
        Get
            Return InternalDTO.Description
        End Get
        Set(ByVal value As String)
            ' String.Compare uses a culture-sensitive comparison. Two Nothing values compare
            ' equal, so assigning Nothing over Nothing raises no notification.
            If String.Compare(value, Description) <> 0 Then
                InternalDTO.Description = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The DTO list is cleared as well, which forces the next Attributes read to fetch the headers
    ''' again instead of rewrapping stale data.
    ''' </summary>
    Public Sub ResetAttributeCache()
        mAttributes = Nothing
        InternalDTO.Attributes = Nothing
    End Sub

    Protected Overrides Sub PropagateAPI(ByVal aApi As IAPI)
        ' Only wrappers that are already built receive the new API; nothing is built here.
        If mAttributes IsNot Nothing Then
            For Each lAttribute In mAttributes
                lAttribute.SetAPIInstance(aApi)
            Next
        End If
    End Sub

    Friend Overrides Sub CommitChanges()
        ' The cast assumes InstanceAPI.Material is a MaterialProcedures; any other implementation
        ' throws InvalidCastException.
        DirectCast(InstanceAPI.Material, MaterialProcedures).UpdateMaterial(Me)
    End Sub


End Class

End Namespace
