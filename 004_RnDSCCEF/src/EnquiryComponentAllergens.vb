Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Model.EF

''' <summary>
''' The additional allergens of an enquiry's components (RndvEnIiCompAl, keyed by the component's
''' UNIQUE_ID and the allergen). The enquiry sibling of 020's ComponentAllergens.
''' </summary>
Public Class EnquiryComponentAllergens
    Inherits BusinessLayer.EF.Base.BusinessObject
    Implements BusinessLayer.Interfaces.SCC.ComponentList.IEnquiryComponentAllergens

    Private mAllergen As Belmebex.EF.Component.Allergen

    Public Sub New(aSession As BusinessLayer.EF.Interfaces.ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' Copies the allergens of the specification component onto the enquiry component; the new
    ''' component's UNIQUE_ID is the one aSpecEnquiryIDCorelation gives for the specification's.
    ''' </summary>
    Friend Sub CreateEnquiryComponentAllergens(aEnquiryComponent As RndvEnIiComp, aSpecificationComponent As RndvSpIiComp,
                                               aSpecEnquiryIDCorelation As Dictionary(Of Decimal?, Decimal?))
        Dim lSpecificationAllergens = Session.Context.RndvSpIiCompAl.Where(Function(x) x.UNIQUE_ID = aSpecificationComponent.UNIQUE_ID).ToList()
        For Each lSpecificationAllergen In lSpecificationAllergens
            Session.Context.RndvEnIiCompAl.Add(New RndvEnIiCompAl With {
                .UNIQUE_ID = aSpecEnquiryIDCorelation(lSpecificationAllergen.UNIQUE_ID).Value,
                .AL = lSpecificationAllergen.AL,
                .IS_DIRECT = lSpecificationAllergen.IS_DIRECT,
                .RndvEnIiComp = aEnquiryComponent})
        Next
    End Sub

    ''' <summary>
    ''' The component's allergens ordered by description; links whose allergen is not found are left out.
    ''' </summary>
    Public Function GetAdditionalAllergens(aCompUniqueId As Decimal) As List(Of AllergenDTO) Implements BusinessLayer.Interfaces.SCC.ComponentList.IEnquiryComponentAllergens.GetAdditionalAllergens
        Dim lReturn As New List(Of AllergenDTO)
        For Each lAllergenEntity In Session.Context.RndvEnIiCompAl.Where(Function(x) x.UNIQUE_ID = aCompUniqueId).ToList()
            Dim lAllergenDTO As AllergenDTO = Allergen.GetFull(lAllergenEntity.AL)
            If lAllergenDTO IsNot Nothing Then lReturn.Add(lAllergenDTO)
        Next
        Return lReturn.OrderBy(Function(x) x.Description).ToList()
    End Function

    ''' <summary>
    ''' Makes the component's links match aNewAdditionalAllergens: links not in it are removed, new
    ''' ones added. Nothing removes every link (the component is being removed).
    ''' </summary>
    Public Sub UpdateAdditionalAllergens(aCompUniqueId As Decimal, aNewAdditionalAllergens As List(Of AllergenDTO)) Implements BusinessLayer.Interfaces.SCC.ComponentList.IEnquiryComponentAllergens.UpdateAdditionalAllergens
        Dim lNewAllergenIds As List(Of Decimal) = If(aNewAdditionalAllergens, New List(Of AllergenDTO)).Select(Function(x) x.ID.Value).ToList()
        Dim lCurrentAllergens = Session.Context.RndvEnIiCompAl.Where(Function(x) x.UNIQUE_ID = aCompUniqueId).ToList()
        For Each lCurrentAllergen In lCurrentAllergens
            If Not lNewAllergenIds.Contains(lCurrentAllergen.AL) Then Session.Context.RndvEnIiCompAl.Remove(lCurrentAllergen)
        Next
        For Each lNewAllergenId In lNewAllergenIds
            If Not lCurrentAllergens.Any(Function(x) x.AL = lNewAllergenId) Then
                Session.Context.RndvEnIiCompAl.Add(New RndvEnIiCompAl With {.UNIQUE_ID = aCompUniqueId, .AL = lNewAllergenId, .IS_DIRECT = "0"})
            End If
        Next
    End Sub

    Private ReadOnly Property Allergen As Belmebex.EF.Component.Allergen
        Get
            If mAllergen Is Nothing Then mAllergen = New Belmebex.EF.Component.Allergen(Session)
            Return mAllergen
        End Get
    End Property

End Class
