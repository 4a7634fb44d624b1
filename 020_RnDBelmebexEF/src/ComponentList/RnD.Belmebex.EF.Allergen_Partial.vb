' Reads and rewrites the additional allergens linked to a component. These are stored as
' RndvSpIiCompAl rows keyed by the component's UNIQUE_ID. Reading turns each row's AL value into a
' full AllergenDTO through a Component.Allergen helper that is created on first use, then sorts
' the results by description. Updating compares the stored rows with a requested list and stages
' removals and additions on Session.Context, giving each change an audit WHAT code and text
' values. Nothing here saves the context.
Imports RnD.Common.Enums
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.ExtensionMethods

Namespace ComponentList


    Public Class ComponentAllergens
        Inherits BusinessLayer.EF.Base.BusinessObject
        Implements BusinessLayer.Interfaces.Belmebex.ComponentList.IComponentAllergens

        ''' <summary>
        ''' Backing field for the Allergen property. It stays Nothing until the property is first
        ''' read.
        ''' </summary>
        Private mAllergen As Component.Allergen

        Public Sub New(aSession As BusinessLayer.EF.Interfaces.ISession(Of Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

#Region "Additional allergens"

        ''' <summary>
        ''' Returns an empty list when the component has no rows. A row is dropped when
        ''' Allergen.GetFull returns Nothing for its AL value.
        ''' </summary>
        Public Function GetAdditionalAllergens(aCompUniqueId As Decimal) As List(Of BusinessLayer.Interfaces.Belmebex.Model.AllergenDTO) Implements BusinessLayer.Interfaces.Belmebex.ComponentList.IComponentAllergens.GetAdditionalAllergens
            Dim lReturn As New List(Of BusinessLayer.Interfaces.Belmebex.Model.AllergenDTO)
            Dim lAllergenEntities = Session.Context.RndvSpIiCompAl.Where(Function(x) x.UNIQUE_ID = aCompUniqueId).ToList
            For Each lAllergenEntity In lAllergenEntities
                Dim lAllergenDTO As BusinessLayer.Interfaces.Belmebex.Model.AllergenDTO = Me.Allergen.GetFull(lAllergenEntity.AL)
                If Not lAllergenDTO Is Nothing Then lReturn.Add(lAllergenDTO)
            Next
            ' Sorted by Description so callers get a stable display order whatever order the rows
            ' came back in.
            Return lReturn.OrderBy(Function(x) x.Description).ToList

        End Function

        ''' <summary>
        ''' Update additional allergens based on current database state and the specified new additional allergens.
        ''' </summary>
        Friend Sub UpdateAdditionalAllergens(
          aComponent As BusinessLayer.Interfaces.Belmebex.Model.ComponentFullDTO,
          aNewAdditionalAllergens As List(Of BusinessLayer.Interfaces.Belmebex.Model.AllergenDTO),
          aParentEntity As Model.EF.RndvSpIiComp,
          aDisplayTitle As String
        )
            Dim ComponentIdentifier As Decimal = aComponent.Identifier
            ' This is Nothing when no list is passed, and the later checks then skip both removal
            ' and addition. A Nothing list therefore leaves stored allergens untouched, while an
            ' empty list removes them all. Every DTO needs an ID, because .Value is read without a
            ' check.
            Dim lNewAllergenIds As IEnumerable(Of Decimal) = aNewAdditionalAllergens?.Select(Function(x) x.ID.Value)
            Dim lCurrentAlleregens As List(Of Model.EF.RndvSpIiCompAl) = Session.Context.RndvSpIiCompAl.Where(Function(x) x.UNIQUE_ID = ComponentIdentifier).ToList
            For Each lCurrentAlleregen In lCurrentAlleregens
                ' The parent link is set on every stored row before the keep-or-remove decision,
                ' so kept rows get it too.
                lCurrentAlleregen.ParentEntity = aParentEntity.RndvSpIi
                ' For example, with stored AL values {1, 2} and requested IDs {2, 3}, row 1 is
                ' removed here, row 2 is left alone, and 3 is added in the second loop.
                If Not lNewAllergenIds Is Nothing AndAlso Not lNewAllergenIds.Contains(lCurrentAlleregen.AL) Then
                    lCurrentAlleregen.WHAT = Common.Enums.What.DELETE_ADDITIONAL_ALLERGEN.GetDescription
                    Dim lTextValues As New Dictionary(Of String, Object)
                    ' The audit text needs the allergen's short description from RndvAl. If that
                    ' lookup finds nothing, the row is still removed, but without an audit
                    ' description.
                    Dim lAL = Session.Context.RndvAl.FindFast(Session.Context, lCurrentAlleregen.AL)
                    If Not lAL Is Nothing Then
                        lTextValues.Add("AL_SHORT_DESC", lAL.SHORT_DESC)
                        lTextValues.Add("COMP_SHORT_DESC", aComponent.ShortDescription)
                        lTextValues.Add("ORDER_NUMBER", aComponent.OrderNumber)
                        lTextValues.Add("DSP_TITLE", aDisplayTitle)

                        lCurrentAlleregen.SetAuditWhatDescription(lCurrentAlleregen.WHAT, Session, Nothing, lTextValues)
                    End If
                    ' The removal is only staged on the context.
                    Session.Context.RndvSpIiCompAl.Remove(lCurrentAlleregen)
                End If
            Next
            If Not aNewAdditionalAllergens Is Nothing Then
                For Each lNewAdditionalAllergen In aNewAdditionalAllergens
                    ' The check runs against the rows loaded at the start, including rows just
                    ' staged for removal. Those cannot match, because their IDs were absent from
                    ' the requested list.
                    If Not lCurrentAlleregens.Select(Function(x) x.AL).Contains(lNewAdditionalAllergen.ID.Value) Then
                        ' The new row is marked IS_DIRECT "0" and linked to the parent component
                        ' entity, so it is saved with it.
                        Dim lCurrentAllergen = New Model.EF.RndvSpIiCompAl() With {
                        .UNIQUE_ID = ComponentIdentifier,
                        .AL = lNewAdditionalAllergen.ID.Value,
                        .IS_DIRECT = "0",
                        .RndvSpIiComp = aParentEntity
                        }
                        lCurrentAllergen.WHAT = Common.Enums.What.ADD_ADDITIONAL_ALLERGEN.GetDescription
                        Dim lTextValues As New Dictionary(Of String, Object)
                        lTextValues.Add("AL_SHORT_DESC", lNewAdditionalAllergen.ShortDescription)
                        lTextValues.Add("COMP_SHORT_DESC", aComponent.ShortDescription)
                        lTextValues.Add("ORDER_NUMBER", aComponent.OrderNumber)
                        lTextValues.Add("DSP_TITLE", aDisplayTitle)

                        lCurrentAllergen.SetAuditWhatDescription(lCurrentAllergen.WHAT, Session, Nothing, lTextValues)
                        lCurrentAllergen.ParentEntity = aParentEntity.RndvSpIi

                        Session.Context.RndvSpIiCompAl.Add(lCurrentAllergen)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' This explicit interface member forwards to the Friend method, so callers inside the
        ''' assembly and callers using the interface run the same logic.
        ''' </summary>
        Private Sub IComponentAllergens_UpdateAdditionalAllergens(aComponent As BusinessLayer.Interfaces.Belmebex.Model.ComponentFullDTO, aNewAdditionalAllergens As List(Of BusinessLayer.Interfaces.Belmebex.Model.AllergenDTO), aParentEntity As Model.EF.RndvSpIiComp, aDisplayTitle As String) Implements BusinessLayer.Interfaces.Belmebex.ComponentList.IComponentAllergens.UpdateAdditionalAllergens
            Me.UpdateAdditionalAllergens(aComponent, aNewAdditionalAllergens, aParentEntity, aDisplayTitle)
        End Sub

#End Region

        ''' <summary>
        ''' Creates the helper with this object's Session on first access and reuses it afterwards.
        ''' </summary>
        Private ReadOnly Property Allergen As Component.Allergen
            Get
                If mAllergen Is Nothing Then mAllergen = New Component.Allergen(Session)
                Return mAllergen
            End Get
        End Property

    End Class
End Namespace
