' Fills a BillOfMaterialFullDTO with what a BOM info field needs for display: header layout rows,
' item grid layout rows and an initial plant. Each routine writes its own properties on the same
' DTO and reads its data through Session.Context. SetBomHeaderLayout also widens the info field
' record's DSP_LEN. SetBomItemGridLayout can write a resolved default layout back to the DTO.
' InitializePlant does nothing unless a custom function is registered, and it validates that
' function's result before storing it.
Option Strict Off

Imports System.Data.Entity

Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Layout
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.CustomFunctionTypes
Imports RnD.Model.EF
Imports LorriVio.Logger

Namespace Specification
Partial Public Class SpecificationInfoField
    Inherits InfoFieldBase(Of SpecificationInfoCardRecord, SpecificationInfoItemRecord, SpecificationInfoItemLayoutRecord)
    Implements ISpecificationInfoField, RnD.BusinessLayer.Interfaces.Common.IComparable

#Region "Bom"

    ''' <summary>
    ''' Raises DSP_LEN to the header layout width but never lowers it: with DSP_LEN 40, a width of
    ''' 55 gives 55, while a width of 30 leaves 40.
    ''' </summary>
    Private Sub SetBomHeaderLayout(aSpecInfoField As SpecificationInfoItemRecord, aBomInformation As BillOfMaterialFullDTO)
        With aSpecInfoField
            Dim bomHeaderDetailsVar = GetBomHeaderLayout(aSpecInfoField)
            Dim width As Decimal = GetBomInfoFieldWidth(bomHeaderDetailsVar.LY, bomHeaderDetailsVar.VERSION)
            If width > .DSP_LEN Then .DSP_LEN = width
            ' ToList materializes the rows, so the loop below changes the in-memory DTOs rather
            ' than the query.
            aBomInformation.BomHeaderLayout = (From lLy In Session.Context.RndvLyBomHeaderDetails Where lLy.LY = bomHeaderDetailsVar.LY AndAlso lLy.VERSION = bomHeaderDetailsVar.VERSION).Select(CustomMapper.RndvLyBomHeaderDetails_Dto).ToList
            For Each lPpr In aBomInformation.BomHeaderLayout
                ' Copies each row's ComputedPropertySelector into ColumnTypeDescription.
                lPpr.ColumnTypeDescription = lPpr.ComputedPropertySelector
            Next
        End With
    End Sub

    ''' <summary>
    ''' Works out one LY/VERSION pair and loads its detail rows into GridLayout. For example,
    ''' DefaultLayout 12 with DefaultLayoutVersion 0 still triggers the lookup, because either value
    ''' being 0 is enough.
    ''' </summary>
    Private Sub SetBomItemGridLayout(aSpecInfoField As SpecificationInfoItemRecord, aBomInformation As BillOfMaterialFullDTO)
        Dim defaultBomGridLy = aBomInformation.DefaultLayout
        Dim defaultBomGridLyVersion = aBomInformation.DefaultLayoutVersion

        ' When either the layout ID or its version is 0, the grid layout is resolved in order: the
        ' info field definition, then the "bomitemlistLy" preference, then the first active layout
        ' with LY_TP BomItemList. Only a layout found on the info field definition is written back to
        ' aBomInformation.
        If defaultBomGridLy = 0 OrElse defaultBomGridLyVersion = 0 Then
            Dim defaultBomGridLayout = BoM.GetDefaultLayoutOfInfoFieldDefinition(aSpecInfoField.RndvIe, RnD.Common.Enums.LayoutType.BomItemList)
            If defaultBomGridLayout Is Nothing Then ' Layout was not found from RndvIe
                Try
                    ' Any exception from the preference lookup, not only a missing preference,
                    ' sends control to the active-layout fallback.
                    Dim lyData = Layout.GetLayoutDefinitionFromPreference("us", "bomitemlistLy")
                    defaultBomGridLy = lyData.ID
                    defaultBomGridLyVersion = lyData.ObjectVersion
                Catch ex As Exception
                    ' If no active BomItemList layout exists, both values stay as read from the
                    ' DTO, and the query below filters on those unchanged numbers.
                    Dim activeLayout = Session.Context.RndvLy.FirstOrDefault(Function(x) x.LY_TP = LayoutType.BomItemList AndAlso x.ACTIVE = NullableBool.True)
                    If activeLayout IsNot Nothing Then
                        defaultBomGridLy = activeLayout.LY
                        defaultBomGridLyVersion = activeLayout.VERSION
                    End If
                End Try
            Else
                defaultBomGridLy = defaultBomGridLayout.LY
                defaultBomGridLyVersion = defaultBomGridLayout.VERSION
                ' Only this branch updates the DTO's defaults; the preference and active-layout
                ' results are used for this call alone.
                aBomInformation.DefaultLayout = defaultBomGridLayout.LY
                aBomInformation.DefaultLayoutVersion = defaultBomGridLayout.VERSION
            End If

        End If
        ' Runs on every path, including when no fallback found anything.
        aBomInformation.GridLayout = (From lLy In Session.Context.RndvLyDetails Where lLy.LY = defaultBomGridLy AndAlso lLy.VERSION = defaultBomGridLyVersion).Select(CustomMapper.RndvLyDetails_Dto).ToList
    End Sub

    ''' <summary>
    ''' Initializes Plant InitialPlant in aBomInformation
    ''' </summary>
    Private Sub InitializePlant(aBomInformation As BillOfMaterialFullDTO)
        ' The custom function is looked up by the name "InitializePlant.vb"; when none is
        ' returned, the DTO's plant fields are left untouched.
        Dim CustomFunctionResolver = Me.CustomFunctionResolver
        Dim iBomInitializer As ISpecificationPlantInitializer = CustomFunctionResolver.GetCustomFunction(Of ISpecificationPlantInitializer)("InitializePlant.vb")
        If iBomInitializer IsNot Nothing Then

            ' The scope object is disposed when the block ends, including when Initialize throws.
            Using New CustomCodeStopwatchScope(Session, iBomInitializer)

                Dim lPlant = iBomInitializer.Initialize(aBomInformation.InfoCard, aBomInformation.InfoCardNodeNumber, aBomInformation.InfoField, aBomInformation.InfoFieldNodeNumber, aBomInformation.SP, aBomInformation.SP_Version)

                ' A result without a value leaves AllowPlantInitialization and InitialPlant as
                ' they were.
                If lPlant.HasValue Then
                    ' This first lookup queries the database by MA_VALUE. The fallback below
                    ' searches only the .Local collections, meaning entities already tracked by
                    ' the context.
                    Dim material = Session.Context.RndvMaterial.FirstOrDefault(Function(x) x.MA_VALUE = aBomInformation.MaterialValue)
                    Dim materialSource As String = Nothing

                    If material IsNot Nothing Then
                        materialSource = material.MA_SOURCE
                    Else
                        Dim specContext = Session.Context.RndvSpContext.Local.FirstOrDefault(Function(x) x.SP = aBomInformation.SP AndAlso x.SP_VERSION = aBomInformation.SP_Version)
                        If specContext IsNot Nothing Then
                            material = Session.Context.RndvMaterial.Local.FirstOrDefault(Function(x) x.MA = specContext.MA)
                            If material IsNot Nothing Then
                                materialSource = material.MA_SOURCE
                            End If
                        End If
                    End If

                    ' Without a material source, only an error is logged; the plant fields are not
                    ' set to the failure values.
                    If materialSource IsNot Nothing Then
                        ' Only "ELRIVEL" materials are checked against the location table. Any other
                        ' source must have a material-location row for this material value and
                        ' plant.
                        If materialSource <> "ELRIVEL" Then        ' non RD&L material
                            ' Any turns this into an existence check for a row linking the
                            ' material value to the returned plant.
                            Dim lNonRdMaterialLo = Session.Context.RndvMaterialLo.Any(Function(x) x.RndvMaterial.MA_VALUE = aBomInformation.MaterialValue AndAlso x.LO = lPlant.Value)
                            If Not lNonRdMaterialLo Then
                                aBomInformation.AllowPlantInitialization = False
                                ' A failed check sets the pair False and -1, so a caller can tell
                                ' rejection apart from a plant being accepted.
                                aBomInformation.InitialPlant = -1
                                Log.Error("Invalid plant received from the 'InitializePlant' custom Function. Plant initialization failed")
                            Else
                                aBomInformation.AllowPlantInitialization = True
                                aBomInformation.InitialPlant = lPlant.Value
                            End If
                        Else
                            ' This branch checks only that the plant exists in RndvLo; it does not
                            ' tie it to the material.
                            Dim lRdLocation = Session.Context.RndvLo.FirstOrDefault(Function(x) x.LO = lPlant.Value)

                            If lRdLocation Is Nothing Then
                                aBomInformation.AllowPlantInitialization = False
                                aBomInformation.InitialPlant = -1
                                Log.Error("Invalid plant received from the 'InitializePlant' custom Function. Plant initialization failed")
                            Else
                                aBomInformation.AllowPlantInitialization = True
                                aBomInformation.InitialPlant = lPlant.Value
                            End If
                        End If
                    Else
                        Log.Error("Material source cannot be identified. Plant initialization failed")
                    End If
                End If
            End Using
        End If
    End Sub

#End Region

End Class

End Namespace
