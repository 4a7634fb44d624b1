' Keeps a formulation material's parameter rows in the EF context in step with the parameter DTOs
' of that material, and builds new parameter DTOs across a material tree. SaveOrUpdate matches
' each DTO against the material's stored rows plus rows added earlier in the same context. It
' updates matches through Update, inserts the rest through Save, and drops rows left unmatched.
' CreateParametersAndCalculateParameterQuantities walks the material and its children recursively,
' taking values from loaded specification parameters where one matches, then runs the quantity
' calculator over the tree. The unit handler is created lazily from the session and shared by
' Update and Save.
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.EF.Unit
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports System.Data.Entity
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common.Extensions
Imports RnD.FormulaWorkbench.EF.Factory

Namespace Formulation

    Public Class FormulationMaterialParameters : Inherits FWBBusinessObject : Implements IFormulationMaterialParameters

        Protected Overrides Property ObjectTypeAbbreviation As String = ObjectType.FormulationParameter.GetDescription

        Private _mUnitPropertyHandler As UnitPropertyHandler = Nothing
        ''' <summary>
        ''' Created on first use and then reused, so Update and Save share one handler bound to the
        ''' session passed to the constructor.
        ''' </summary>
        Private ReadOnly Property UnitPropertyHandler() As UnitPropertyHandler
            Get
                If _mUnitPropertyHandler Is Nothing Then
                    _mUnitPropertyHandler = New UnitPropertyHandler(Session)
                End If
                Return _mUnitPropertyHandler
            End Get
        End Property

        Public Sub New(ByVal aSession As ISession(Of Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Expects aMaterialFromDb with its RndvFmPs collection available. Example: stored rows A
        ''' and B and DTOs matching A plus a new key C give A updated, C inserted and B removed from
        ''' the collection.
        ''' </summary>
        Public Sub SaveOrUpdate(ByVal aMaterialFromDb As RndvFmMat, ByVal aMaterialDTO As FormulationMaterialDTO) Implements IFormulationMaterialParameters.SaveOrUpdate

            'Collect all Formulation Material Parameters inserted from the last Save in order to cover also parameters with same ParameterID
            Dim lAddedParameters As List(Of RndvFmPs) = aMaterialFromDb.RndvFmPs.ToList()
            ' Picks up rows in Added state for this material and request that are not yet in the
            ' navigation collection, such as rows inserted by Save earlier in the same context, so
            ' they are matched rather than inserted twice.
            Dim lAddedInThisContext As IEnumerable(Of Entity.Infrastructure.DbEntityEntry(Of RndvFmPs)) = Session.Context.ChangeTracker.Entries(Of RndvFmPs)().Where(Function(x) x.State = EntityState.Added AndAlso x.Entity.MAT = aMaterialFromDb.UNIQUE_ID AndAlso x.Entity.RQ = aMaterialFromDb.RQ AndAlso Not (lAddedParameters.Contains(x.Entity)))
            Dim lNewParameters As List(Of RndvFmPs) = lAddedInThisContext.Select(Function(x) x.Entity).ToList

            If lNewParameters IsNot Nothing AndAlso lNewParameters.Any Then
                lAddedParameters.AddRange(lNewParameters)
            End If

            'PLEASE NOTE THAT Child materials don’t have in the FWB tree their related parameters, thus no additional management related to parameters is required here   
            For Each lParameterDTO In aMaterialDTO.Parameters
                ' A DTO matches a row by material, request, parameter ID, parameter version and header,
                ' and the first match wins.
                Dim lParameterFromDb As RndvFmPs = lAddedParameters.FirstOrDefault(Function(x) x.MAT = lParameterDTO.MaterialUniqueID AndAlso x.RQ = lParameterDTO.Request AndAlso x.PR = lParameterDTO.ParameterID AndAlso x.PR_VERSION = lParameterDTO.ParameterVersion AndAlso x.HEADER = lParameterDTO.Header)

                ' Key fields are not rewritten on a match because they are exactly what the lookup
                ' compared.
                If lParameterFromDb IsNot Nothing Then
                    Update(lParameterFromDb, lParameterDTO)

                    ' Taking the matched row out of the working list means a second DTO with the
                    ' same key cannot update it again and goes to Save instead. It also leaves
                    ' only unmatched rows for the removal loop below.
                    lAddedParameters.Remove(lParameterFromDb)

                Else
                    ' The new entity is not added to lAddedParameters, so the removal loop never
                    ' touches it.
                    Save(lParameterDTO)

                End If
            Next

            'Remove unused parameters
            For Each lParameterFromDb In lAddedParameters
                ' Rows that came only from the change tracker may not be in this collection, in
                ' which case the removal has no effect on them.
                aMaterialFromDb.RndvFmPs.Remove(lParameterFromDb)
                ' Rows added in this context and never stored are detached so the context stops
                ' tracking them and does not insert them.
                If lNewParameters.Contains(lParameterFromDb) Then Session.Context.Entry(lParameterFromDb).State = EntityState.Detached
            Next

        End Sub

        ''' <summary>
        ''' Must run before Update overwrites QUANTITY, since it compares the old value with the
        ''' DTO. Equals treats two empty quantities as equal, so only a real quantity change marks
        ''' the row as changed.
        ''' </summary>
        Private Sub SetWhatIfRequired(ByRef aParameterFromDb As RndvFmPs, ByVal aParameterDTO As FormulationParameterDTO)
            If Not Equals(aParameterFromDb.QUANTITY, aParameterDTO.Quantity) Then
                aParameterFromDb.WHAT = What.Changed.GetDescription
            End If
        End Sub

        ''' <summary>
        ''' Copies only the value fields. The unit is stored as the handler's main property of the
        ''' DTO unit, not as the DTO value itself.
        ''' </summary>
        Public Sub Update(ByVal aParameterFromDb As RndvFmPs, aParameterDTO As FormulationParameterDTO) Implements IFormulationMaterialParameters.Update
            SetWhatIfRequired(aParameterFromDb, aParameterDTO)
            aParameterFromDb.QUANTITY = aParameterDTO.Quantity
            aParameterFromDb.CONTRIBUTED_QUANTITY = aParameterDTO.ContributedQuantity
            aParameterFromDb.UNIT = UnitPropertyHandler.GetUnitMainProperty(aParameterDTO.Unit)
            aParameterFromDb.FORMAT = aParameterDTO.Format
        End Sub

        ''' <summary>
        ''' Builds a fresh row from every DTO field with the default LOG_HS and registers it through
        ''' AddFast on the context set. The row is not put into the material's RndvFmPs collection
        ''' here, which is why SaveOrUpdate also reads the change tracker.
        ''' </summary>
        Public Sub Save(ByVal aParameterDTO As FormulationParameterDTO) Implements IFormulationMaterialParameters.Save
            Dim lParameterEO As New RndvFmPs With {.RQ = aParameterDTO.Request,
                .PR = aParameterDTO.ParameterID,
                .PR_VERSION = aParameterDTO.ParameterVersion,
                .HEADER = aParameterDTO.Header,
                .PR_SEQ = aParameterDTO.ParameterSequence,
                .IC = aParameterDTO.InfoCard,
                .ICNODE = aParameterDTO.InfoCardNode,
                .IINODE = aParameterDTO.InfoFieldNode,
                .MAT = aParameterDTO.MaterialUniqueID,
                .SHORT_DESCRIPTION = aParameterDTO.ShortDescription,
                .QUANTITY = aParameterDTO.Quantity,
                .CONTRIBUTED_QUANTITY = aParameterDTO.ContributedQuantity,
                .UNIT = UnitPropertyHandler.GetUnitMainProperty(aParameterDTO.Unit),
                .FORMAT = aParameterDTO.Format}

            lParameterEO.LOG_HS = DefaultLogHs
            Session.Context.RndvFmPs.AddFast(Session.Context, lParameterEO)
        End Sub

        ''' <summary>
        ''' Produces one SpecValues per material, the parent before its children, depth first. A
        ''' material missing either its specification or its version contributes an entry with
        ''' default values. Child results are appended without merging, so a pair shared by several
        ''' materials appears once for each of them.
        ''' </summary>
        Public Function PrepareSpecListForParametersLoad(aMaterial As FormulationMaterialDTO) As List(Of SpecValues) Implements IFormulationMaterialParameters.PrepareSpecListForParametersLoad
            Dim lResultList As New List(Of SpecValues)()
            Dim lMaterialSpecValue As New SpecValues()
            If aMaterial.Specification <> Nothing AndAlso aMaterial.SpecificationVersion <> Nothing Then
                lMaterialSpecValue.Specification = aMaterial.Specification
                lMaterialSpecValue.SpecificationVersion = aMaterial.SpecificationVersion
            End If
            If Not lResultList.Any(Function(x) x.Specification.Value = lMaterialSpecValue.Specification.Value AndAlso x.SpecificationVersion.Value = lMaterialSpecValue.SpecificationVersion.Value) Then
                lResultList.Add(lMaterialSpecValue)
            End If
            If aMaterial.Children IsNot Nothing AndAlso aMaterial.Children.Any Then
                For Each lMaterial In aMaterial.Children
                    lResultList.AddRange(PrepareSpecListForParametersLoad(lMaterial))
                Next
            End If
            Return lResultList
        End Function

        ''' <summary>
        ''' Returns one inner list per pair of selected parameter and value field. Each inner list
        ''' holds the DTOs for the material and all its descendants. Example: two selections with
        ''' three and one value fields give four inner lists; for a material with two children, each
        ''' list has three DTOs. A null material or selection returns an empty list and skips the
        ''' calculation.
        ''' </summary>
        Public Function CreateParametersAndCalculateParameterQuantities(aMaterial As FormulationMaterialDTO, aSelectedParameters As List(Of SelectedParameter), aLoadedParameters As List(Of ParameterPPSGSpecificationDTO)) As List(Of List(Of FormulationParameterDTO)) Implements IFormulationMaterialParameters.CreateParametersAndCalculateParameterQuantities
            Dim lCreatedParameters As New List(Of List(Of FormulationParameterDTO))
            If aMaterial Is Nothing OrElse aSelectedParameters Is Nothing Then
                Return lCreatedParameters
            End If
            For Each lSelectedParameter In aSelectedParameters
                For Each lValueField In lSelectedParameter.ValueField
                    Dim lCreatedParameterList As List(Of FormulationParameterDTO) = CreateParametersRecursively(aMaterial, lSelectedParameter, lValueField, aLoadedParameters)
                    lCreatedParameters.Add(lCreatedParameterList)
                Next
            Next
            ' Runs only after every new DTO has been attached to the tree, because the calculator
            ' works on aMaterial and not on the returned lists.
            QuantityCalculator.CalculateParameterQuantities(aMaterial)
            Return lCreatedParameters
        End Function

        Private Function CreateParametersRecursively(aMaterial As FormulationMaterialDTO, aSelectedParameter As SelectedParameter, aValueField As String, aLoadedParameters As List(Of ParameterPPSGSpecificationDTO)) As List(Of FormulationParameterDTO)
            Dim lParameters As New List(Of FormulationParameterDTO)
            ' The first loaded entry whose specification, specification version and parameter
            ' definition equal the material's and the selection's is used.
            Dim lLoadedParameter As ParameterPPSGSpecificationDTO = aLoadedParameters.FirstOrDefault(Function(x) x.SP = aMaterial.Specification AndAlso x.SP_VERSION = aMaterial.SpecificationVersion AndAlso x.ParameterDefinition.Value = aSelectedParameter.ID.Value)
            Dim lFormulationParameter As FormulationParameterDTO
            If lLoadedParameter IsNot Nothing Then
                ' A specification entry exists, so the identity and info-card fields come from it.
                ' The quantity is read from the limit named by the value field, and the
                ' contributed quantity starts at zero.
                lFormulationParameter = New FormulationParameterDTO With {.MaterialUniqueID = aMaterial.MaterialUniqueID,
                    .ParameterID = Convert.ToDecimal(lLoadedParameter.ParameterDefinition, Globalization.CultureInfo.InvariantCulture),
                    .ParameterVersion = Convert.ToDecimal(lLoadedParameter.ParameterDefinitionVersion, Globalization.CultureInfo.InvariantCulture),
                    .Header = aValueField,
                    .ParameterSequence = lLoadedParameter.Sequence,
                    .InfoCard = lLoadedParameter.InfoCard,
                    .InfoCardNode = lLoadedParameter.InfoCardNode,
                    .InfoFieldNode = lLoadedParameter.InfoFieldNode,
                    .ShortDescription = lLoadedParameter.ShortDescription,
                    .Quantity = GetQuantity(lLoadedParameter, aValueField),
                    .ContributedQuantity = 0.0,
                    .Unit = lLoadedParameter.Unit,
                    .Format = lLoadedParameter.Format}
            Else
                ' With no specification entry for this material, the identity comes from the
                ' selection and the quantities and info-card nodes are left empty.
                lFormulationParameter = New FormulationParameterDTO With {.MaterialUniqueID = aMaterial.MaterialUniqueID,
                    .ParameterID = Convert.ToDecimal(aSelectedParameter.ID, Globalization.CultureInfo.InvariantCulture),
                    .ParameterVersion = Convert.ToDecimal(aSelectedParameter.ObjectVersion, Globalization.CultureInfo.InvariantCulture),
                    .Header = aValueField,
                    .ParameterSequence = aSelectedParameter.Sequence,
                    .InfoCard = Nothing,
                    .InfoCardNode = Nothing,
                    .InfoFieldNode = Nothing,
                    .ShortDescription = aSelectedParameter.ShortDescription,
                    .Quantity = Nothing,
                    .ContributedQuantity = Nothing,
                    .Unit = aSelectedParameter.Unit,
                    .Format = aSelectedParameter.Format}
            End If
            ' The DTO joins the material's own list so the quantity calculator and a later
            ' SaveOrUpdate see it.
            If aMaterial.Parameters Is Nothing Then
                aMaterial.Parameters = New List(Of FormulationParameterDTO)
            End If
            aMaterial.Parameters.Add(lFormulationParameter)
            lParameters.Add(lFormulationParameter)
            ' Each child gets its own DTO for the same parameter and value field, looked up
            ' against that child's specification.
            If aMaterial.Children IsNot Nothing AndAlso aMaterial.Children.Any Then
                For Each lMaterial In aMaterial.Children
                    lParameters.AddRange(CreateParametersRecursively(lMaterial, aSelectedParameter, aValueField, aLoadedParameters))
                Next
            End If
            Return lParameters
        End Function

        ''' <summary>
        ''' Maps a value field name to the matching specification limit. Example: "HighLimit"
        ''' returns aParameter.HighLimit. Any name not listed, including a case variant, yields
        ''' Nothing.
        ''' </summary>
        Private Function GetQuantity(aParameter As ParameterPPSGSpecificationDTO, aValueField As String) As Double?
            Select Case aValueField
                Case "Target"
                    Return aParameter.Target
                Case "HighDeviation"
                    Return aParameter.HighDeviation
                Case "HighLimit"
                    Return aParameter.HighLimit
                Case "HighSpec"
                    Return aParameter.HighSpec
                Case "LowDeviation"
                    Return aParameter.LowDeviation
                Case "LowLimit"
                    Return aParameter.LowLimit
                Case "LowSpec"
                    Return aParameter.LowSpec
                Case Else
                    Return Nothing
            End Select
        End Function

    End Class

End Namespace
