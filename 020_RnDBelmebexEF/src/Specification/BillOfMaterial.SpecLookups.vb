' Private lookup helpers for the bill of material. One resolves a specification's material,
' looking in tracked context entities before querying the database. Another maps a component
' specification's attribute rows to DTOs and fills their value lists. A third overlays non-empty
' BOM item values onto spec attributes and returns copies tied to a parent specification id and
' version.
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Belmebex.BillOfMaterial
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Belmebex.EF.Specification
Imports RnD.Model.EF
Imports System.Data.Entity

Namespace Specification
    Partial Public Class BillOfMaterial
        Inherits BusinessLayer.EF.Base.BusinessObject
        Implements IBillOfMaterial

#Region "Fields"

        ''' <summary>
        ''' Default header height
        ''' </summary>
        Friend Const HEADER_HEIGHT As Decimal = 190

#End Region ' Fields

#Region "Methods"

        ''' <summary>
        ''' Get material of specification.
        ''' </summary>
        ''' <param name="aSpId">Spec id.</param>
        Private Function GetMaterialOfSpecification(ByVal aSpId As Decimal) As RndvMaterial
            ' Searches entities already tracked by the context first, so unsaved or already-loaded
            ' spec contexts are found without a database query.
            Dim specialKeybySp As RndvSpContext = Session.Context.RndvSpContext.Local.FirstOrDefault(Function(x As RndvSpContext) x.SP = aSpId)
            If specialKeybySp Is Nothing Then
                ' Only on a local miss is the database queried, eagerly loading RndvMaterial so
                ' the navigation check below can use it.
                specialKeybySp = Session.Context.RndvSpContext.Include("RndvMaterial").FirstOrDefault(Function(x) x.SP = aSpId)
            End If

            ' Missing from both local cache and database raises a translated
            ' "SpecificationContext" business error.
            If specialKeybySp Is Nothing Then
                Throw New BusinessException(GetTranslatedException("SpecificationContext"))
            End If

            ' get material of spec
            If specialKeybySp.RndvMaterial IsNot Nothing Then
                Return specialKeybySp.RndvMaterial
            Else
                ' Fallback when the navigation is empty: matches on MA only among materials
                ' already tracked locally, with no database query, so an untracked material ends
                ' in "MaterialNotFound".
                Dim materialBySpecialKey As RndvMaterial = Session.Context.RndvMaterial.Local.FirstOrDefault(Function(x As RndvMaterial) x.MA = specialKeybySp.MA)
                If materialBySpecialKey IsNot Nothing Then
                    Return materialBySpecialKey
                Else
                    Throw New BusinessException(GetTranslatedException("MaterialNotFound"))
                End If
            End If
        End Function

        ''' <summary>
        ''' Get attributes of specification.
        ''' </summary>
        ''' <param name="aComponentSpec">Component specification.</param>
        Private Function GetAttributesFromSpecification(ByVal aComponentSpec As RndvSp) As List(Of AttributeDTO)
            Dim resultList As New List(Of AttributeDTO)
            ' Materializes the attribute collection into a list before iterating it.
            Dim componentSpecAttributes As List(Of RndvSpAu) = aComponentSpec.RndvSpAu.ToList

            For Each spAu In componentSpecAttributes
                Dim rndSpAtt As New AttributeDTO
                ' Each attribute row gets its own new DTO, keeping the collection's order.
                BomAssembler.Map(spAu, rndSpAtt)
                resultList.Add(rndSpAtt)
            Next

            ' Load attribute information's
            BomItemAttributes.FillValueList(resultList.AsQueryable)

            ' Empty when the specification has no attribute rows.
            Return resultList
        End Function

        ''' <summary>
        ''' Get specification attributes that contains value in spec attributes.
        ''' </summary>
        ''' <param name="aSpecAttributes">Spec attributes</param>
        ''' <param name="aBomItemAttributes">Bom item attributes</param>
        ''' <param name="aParentSpecId">Parent specification id.</param>
        ''' <param name="aParentSpecVersion">Parent specification version.</param>
        Private Function GetSpecAttributesWithValues(ByVal aSpecAttributes As List(Of AttributeDTO), ByVal aBomItemAttributes As List(Of AttributeDTO), ByVal aParentSpecId As Decimal?, ByVal aParentSpecVersion As Decimal?) As List(Of AttributeDTO)
            Dim bomItemAttributes As New List(Of AttributeDTO)

            ' Matching requires both ID and ObjectVersion to be equal; both must be set on every
            ' attribute, since reading Value of an empty nullable throws.
            For Each specAttribute In aSpecAttributes
                ' Based on over spec values
                Dim bomItemAttribute = aBomItemAttributes.FirstOrDefault(Function(x) x.ID.Value = specAttribute.ID.Value AndAlso x.ObjectVersion.Value = specAttribute.ObjectVersion.Value)
                If bomItemAttribute IsNot Nothing Then
                    ' A BOM item value overrides only when non-empty: spec "10" with item "" stays
                    ' "10", with item "12" becomes "12". The input spec attribute itself is
                    ' changed.
                    If Not String.IsNullOrEmpty(bomItemAttribute.Value) Then
                        ' Use smartpart attribute.
                        specAttribute.Value = bomItemAttribute.Value
                    End If
                End If

                ' copy to smartpart attribute to other list
                Dim smartPartAttribute = specAttribute.CreateCopy(Session)
                ' Parent id and version may be Nothing and are assigned as given.
                smartPartAttribute.ParentId = aParentSpecId
                smartPartAttribute.ParentVersion = aParentSpecVersion
                bomItemAttributes.Add(smartPartAttribute)
            Next
            ' One entry per spec attribute, same order, including attributes with no matching BOM
            ' item.
            Return bomItemAttributes
        End Function

#End Region ' Methods

    End Class
End Namespace
