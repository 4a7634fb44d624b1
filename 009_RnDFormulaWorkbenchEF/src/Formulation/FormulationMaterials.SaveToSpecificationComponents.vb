' Rebuilds a specification's component list from the components of one formulation material. It
' first chooses the target info field. It uses the first component that carries all three
' coordinates if the specification confirms that field is a component list, and otherwise the
' specification's first component-list field. Existing component rows at that field are deleted.
' Each distinct component identifier gets a fresh sequence value, and new rows are inserted under
' those values. Language, AL, AU and AU-language child rows and matching formulation component
' rows are copied across from the old identifier to the new one. Finally each DTO component's
' identifiers are overwritten with the new values.
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation

Imports RnD.Customizations.API
Imports RnD.BusinessLayer.Interfaces.FDL
Imports RnD.BusinessLayer.Interfaces.FWB
Imports RnD.BusinessLayer.Interfaces.ERP
Imports RnD.BusinessLayer.Interfaces.FWB.Model

Imports RnD.Common
Imports RnD.Common.Constants
Imports RnD.Common.Enums
Imports RnD.Common.Files.Shared

Imports RnD.FormulaEvaluator

Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.Model.Helper

Imports RnD.FormulaWorkbench.EF.Factory
Imports RnD.Model.EF.ExtensionMethods

Imports System.Data.Entity
Imports System.Globalization

Namespace Formulation
Partial Public Class FormulationMaterials
    Inherits FWBBusinessObject
    Implements IFormulationMaterials
#Region "Private methods"

    ''' <summary>
    ''' Works entirely through Session.Context and only stages changes. Nothing here saves, so the
    ''' caller decides when the deletes and inserts are committed.
    ''' </summary>
    Private Sub SaveToSpecificationComponents(ByVal aMaterial As FormulationMaterialDTO)

        Dim iInfoCard As Decimal
        Dim iInfoCardNode As Decimal
        Dim iInfoFieldNode As Decimal

        ' Only the first component with nonzero InfoCard, InfoCardNode and InfoFieldNode supplies
        ' the coordinates, and the loop stops there. Later components' coordinates are ignored.
        Dim lIsSet = False
        For Each cItem In aMaterial.Components
            If cItem.InfoCard <> 0 AndAlso cItem.InfoCardNode <> 0 AndAlso cItem.InfoFieldNode <> 0 Then
                iInfoCard = cItem.InfoCard
                iInfoCardNode = cItem.InfoCardNode
                iInfoFieldNode = cItem.InfoFieldNode

                lIsSet = True
                Exit For
            End If
        Next

        If lIsSet Then
            ' Find looks up by the full composite key of specification, version and the three
            ' coordinates. The result counts only if its display type is ComponentList; a missing
            ' or differently typed field drops to the search below.
            Dim lSpIi = Session.Context.RndvSpIi.Find(aMaterial.Specification, aMaterial.SpecificationVersion, iInfoCard, iInfoCardNode, iInfoFieldNode)
            If lSpIi Is Nothing OrElse lSpIi.DSP_TP <> DisplayType.ComponentList Then
                Log.Debug($"The component list infofield specified (IC={iInfoCard}, ICNODE={iInfoCardNode}, IINODE={iInfoFieldNode}) is invalid for specification 
                               {aMaterial.Specification}[{aMaterial.SpecificationVersion}]. Searching for another field...")
                lIsSet = False
            End If
        End If

        If Not lIsSet Then
            ' Picks the first component-list field of this specification and version with no
            ' ordering. If several exist, which one is used depends on the query result.
            Dim lSpIi = Session.Context.RndvSpIi.Where(Function(lItem) lItem.SP = aMaterial.Specification AndAlso lItem.SP_VERSION = aMaterial.SpecificationVersion AndAlso lItem.DSP_TP = DisplayType.ComponentList).FirstOrDefault()

            If lSpIi Is Nothing Then
                ' The database query does not see rows added in this context but not yet saved.
                ' The change tracker is therefore searched as a second source.
                lSpIi = Session.Context.ChangeTracker.Entries(Of RndvSpIi).Where(Function(lEntry) lEntry.Entity.SP = aMaterial.Specification AndAlso lEntry.Entity.SP_VERSION = aMaterial.SpecificationVersion AndAlso lEntry.Entity.DSP_TP = DisplayType.ComponentList).Select(Function(lEntry) lEntry.Entity).FirstOrDefault()

                If lSpIi Is Nothing Then
                    Log.Warn($"No component list found for specification {aMaterial.Specification}[{aMaterial.SpecificationVersion}]. Nothing to do")
                    ' Returning here leaves the specification and the DTO components untouched.
                    Return
                End If

            End If

            iInfoCard = lSpIi.IC
            iInfoCardNode = lSpIi.ICNODE
            iInfoFieldNode = lSpIi.IINODE
        End If

        ' The filter matches specification, version, ICNODE and IINODE. IC is not part of it.
        Dim lSpIiComponents = Session.Context.RndvSpIiComp.Where(Function(x) x.SP = aMaterial.Specification AndAlso x.SP_VERSION = aMaterial.SpecificationVersion AndAlso x.ICNODE = iInfoCardNode AndAlso x.IINODE = iInfoFieldNode).ToList()

        If Not lSpIiComponents.Any() Then
            ' This is the same change-tracker fallback as above, used when the database has no
            ' component rows for the field yet.
            lSpIiComponents = Session.Context.ChangeTracker.Entries(Of RndvSpIiComp).Where(Function(x) x.Entity.SP = aMaterial.Specification AndAlso x.Entity.SP_VERSION = aMaterial.SpecificationVersion AndAlso x.Entity.ICNODE = iInfoCardNode AndAlso x.Entity.IINODE = iInfoFieldNode).Select(Function(x) x.Entity).ToList()

        End If

        Log.Debug($"Using component list at (IC={iInfoCard}, ICNODE={iInfoCardNode}, IINODE={iInfoFieldNode}) for specification 
                        {aMaterial.Specification}[{aMaterial.SpecificationVersion}]. Overwriting {lSpIiComponents.Count} components ...")

        ' All existing rows are removed before any new ones are added, so the list is fully
        ' replaced rather than merged.
        For Each item In lSpIiComponents
            Session.Context.RndvSpIiComp.RemoveFast(Session.Context, item)
        Next

        Dim lDictionary As Dictionary(Of Decimal, Decimal)
        lDictionary = New Dictionary(Of Decimal, Decimal)

        ' Distinct gives one new value per identifier and keeps Dictionary.Add from throwing on
        ' duplicates. For example, identifiers {5, 7, 5} become {5, 7} and two sequence values are
        ' requested. Both components with identifier 5 then receive the same new UNIQUE_ID.
        Dim lIds = aMaterial.Components.Select(Function(lItem) lItem.Identifier).Distinct().ToList()
        Dim lGeneratedValues = SequenceGenerator.GetSequenceList(Of RndvSpIiComp)(lIds.Count)

        ' The dictionary maps each old identifier to its new sequence value by position in the two
        ' lists.
        For i As Integer = 0 To lIds.Count - 1
            lDictionary.Add(lIds.Item(i), lGeneratedValues.Item(i))
        Next

        ' Child rows are fetched once, keyed by the old identifiers, before the loop. The loop
        ' then filters these lists in memory instead of querying per component.
        Dim lSpIiCompLangs = Session.Context.RndvSpIiCompLang.Where(Function(lItem) lDictionary.Keys.Contains(lItem.UNIQUE_ID)).ToList
        Dim lSpIiCompAls = Session.Context.RndvSpIiCompAl.Where(Function(lItem) lDictionary.Keys.Contains(lItem.UNIQUE_ID)).ToList
        Dim lSpIiCompAus = Session.Context.RndvSpIiCompAu.Where(Function(lItem) lDictionary.Keys.Contains(lItem.UNIQUE_ID)).ToList
        Dim lSpIiCompAuLangs = Session.Context.RndvSpIiCompAuLang.Where(Function(lItem) lDictionary.Keys.Contains(lItem.UNIQUE_ID)).ToList

        Dim lFmComps = Session.Context.RndvFmComp.Where(Function(lItem) lItem.RQ = aMaterial.Request AndAlso lItem.MAT = aMaterial.MaterialUniqueID).ToList
        For Each lCompItem In aMaterial.Components

            ' ID.Value and ObjectVersion.Value throw InvalidOperationException when empty. A
            ' missing Quantity becomes a null QUANTITY rather than zero.
            Dim lSpIiComp = New RndvSpIiComp With {.SP = aMaterial.Specification, .SP_VERSION = aMaterial.SpecificationVersion, .IC = iInfoCard, .ICNODE = iInfoCardNode, .IINODE = iInfoFieldNode, .CP = lCompItem.ID.Value, .CP_VERSION = lCompItem.ObjectVersion.Value, .SHORT_DESC = lCompItem.ShortDescription, .DESCRIPTION = lCompItem.Description, .QUANTITY = If(lCompItem.Quantity.HasValue, Convert.ToDecimal(lCompItem.Quantity, CultureInfo.InvariantCulture), CType(Nothing, Decimal?)), .UNIQUE_ID = lDictionary(lCompItem.Identifier), .ORDER_NUMBER = lCompItem.OrderNumber, .DECLARED = lCompItem.Declared}
            If lCompItem.ParentIdentifier.HasValue Then
                ' The parent is mapped through the same dictionary, so a ParentIdentifier that is
                ' not among this material's component identifiers throws KeyNotFoundException.
                lSpIiComp.PARENT_IDENTIFIER = lDictionary(lCompItem.ParentIdentifier.Value)
            End If

            Session.Context.RndvSpIiComp.AddFast(Session.Context, lSpIiComp)

            ' Language rows of the old identifier are copied under the new one. The old rows are
            ' not removed here.
            Dim lSpIiCompLang As List(Of RndvSpIiCompLang) = (From lItem In lSpIiCompLangs Where lItem.UNIQUE_ID = lCompItem.Identifier).ToList()
            If lSpIiCompLang.Any() Then
                Session.Context.RndvSpIiCompLang.AddRange(lSpIiCompLang.Select(Function(lItem) New RndvSpIiCompLang With {.UNIQUE_ID = lDictionary(lItem.UNIQUE_ID), .LANG_ID = lItem.LANG_ID, .SHORT_DESC = lItem.SHORT_DESC, .DESCRIPTION = lItem.DESCRIPTION}).ToList())
            End If

            Dim lSpIiCompAl = (From lItem In lSpIiCompAls Where lItem.UNIQUE_ID = lCompItem.Identifier).ToList()
            If lSpIiCompAl.Any() Then
                Session.Context.RndvSpIiCompAl.AddRange(lSpIiCompAl.Select(Function(lItem) New RndvSpIiCompAl With {.UNIQUE_ID = lDictionary(lItem.UNIQUE_ID), .AL = lItem.AL, .IS_DIRECT = lItem.IS_DIRECT}).ToList())
            End If

            Dim lSpIiCompAu = (From lItem In lSpIiCompAus Where lItem.UNIQUE_ID = lCompItem.Identifier).ToList()
            If lSpIiCompAu.Any() Then
                Session.Context.RndvSpIiCompAu.AddRange(lSpIiCompAu.Select(Function(lItem) New RndvSpIiCompAu With {.UNIQUE_ID = lDictionary(lItem.UNIQUE_ID), .ROOT_PARENT_ID = lItem.ROOT_PARENT_ID, .AU = lItem.AU, .AU_VERSION = lItem.AU_VERSION, .AUSEQ = lItem.AUSEQ, .SP = lItem.SP, .SP_VERSION = lItem.SP_VERSION, .VALUE = lItem.VALUE}).ToList())
            End If

            Dim lSpIiCompAuLang = (From lItem In lSpIiCompAuLangs Where lItem.UNIQUE_ID = lCompItem.Identifier).ToList()
            If lSpIiCompAuLang.Any() Then
                Session.Context.RndvSpIiCompAuLang.AddRange(lSpIiCompAuLang.Select(Function(lItem) New RndvSpIiCompAuLang With {.UNIQUE_ID = lDictionary(lItem.UNIQUE_ID), .AU = lItem.AU, .AUSEQ = lItem.AUSEQ, .LANG_ID = lItem.LANG_ID, .VALUE = lItem.VALUE}).ToList())
            End If

            ' SingleOrDefault throws if more than one formulation component row for this request
            ' and material shares the old identifier.
            Dim lFmComp = lFmComps.SingleOrDefault(Function(lItem) lItem.UNIQUE_ID = lCompItem.Identifier)
            If lFmComp IsNot Nothing Then
                ' The old formulation row is removed and a new one is added that carries the new
                ' UNIQUE_ID. Its other values are taken from the new specification component row,
                ' so the two stay aligned.
                Session.Context.RndvFmComp.Remove(lFmComp)

                Dim lNewFmComp = New RndvFmComp With {.RQ = aMaterial.Request, .MAT = aMaterial.MaterialUniqueID, .UNIQUE_ID = lSpIiComp.UNIQUE_ID, .SP = aMaterial.Specification, .SP_VERSION = aMaterial.SpecificationVersion, .CP = lSpIiComp.CP, .CP_VERSION = lSpIiComp.CP_VERSION, .IC = lSpIiComp.IC, .ICNODE = lSpIiComp.ICNODE, .IINODE = lSpIiComp.IINODE, .SHORT_DESCRIPTION = lSpIiComp.SHORT_DESC, .QUANTITY = lSpIiComp.QUANTITY, .ORDER_NUMBER = lSpIiComp.ORDER_NUMBER, .PARENT_IDENTIFIER = lSpIiComp.PARENT_IDENTIFIER, .LOG_HS = lSpIiComp.LOG_HS, .DECLARED = lSpIiComp.DECLARED}
                Session.Context.RndvFmComp.AddFast(Session.Context, lNewFmComp)
            End If

            ' The write-back happens last for each component. The child and formulation lookups
            ' above compare against the old identifier, and the caller receives the new values.
            lCompItem.Identifier = lSpIiComp.UNIQUE_ID
            lCompItem.ParentIdentifier = lSpIiComp.PARENT_IDENTIFIER

        Next

    End Sub

#End Region

End Class
End Namespace
