' Partial business object behind IBillOfMaterial that answers bill-of-material questions for a
' specification version from its session's data context. It checks whether an info field is shown
' as a bill of material, assembles an empty BOM header from specification, plant, info item and
' material data, and builds empty BOM items for a batch of component specifications. Helper
' objects are created lazily from the session through private properties and cached in fields.
' Item construction is delegated to GetBomItemFromSpecs once a component passes the context check
' in HasValidContext.
Option Strict On
Imports KellermanSoftware.CompareNetObjects
Imports Microsoft.VisualBasic.FileIO
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Layout
Imports RnD.BusinessLayer.EF.Unit
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex
Imports RnD.BusinessLayer.Interfaces.Belmebex.BillOfMaterial
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Belmebex.Common
Imports RnD.Belmebex.EF.Material
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Specification

    Partial Public Class BillOfMaterial
        Inherits RnD.BusinessLayer.EF.Base.BusinessObject
        Implements IBillOfMaterial

#Region "Members"

        'BusinessObjects
        Private mBomItemAttributes As RnD.Belmebex.EF.Specification.BillOfMaterialAttributes
        ''' <summary>
        ''' Each helper stays Nothing until its property below first creates it from the session,
        ''' after which that property returns the same instance.
        ''' </summary>
        Private mBomAssembler As RnD.Belmebex.EF.ModelAssemblers.BillOfMaterialAssembler = Nothing
        Private mSpecificationAttributes As SpecificationAttributes = Nothing
        Private mMaterialPlants As MaterialPlants
        Private mLayout As BusinessLayer.EF.Layout.Layout
        Private _mUnitPropertyHandler As BusinessLayer.EF.Unit.UnitPropertyHandler = Nothing

#End Region

#Region "Constructor"

        ''' <summary>
        ''' The base class keeps the session; every helper and query in this class goes through its
        ''' Session and Context.
        ''' </summary>
        Public Sub New(ByVal aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region

#Region "Properties"

        Private ReadOnly Property MaterialPlants() As MaterialPlants
            Get
                If mMaterialPlants Is Nothing Then
                    mMaterialPlants = New MaterialPlants(Me.Session)
                End If
                Return mMaterialPlants
            End Get
        End Property

        Private ReadOnly Property BomAssembler() As BillOfMaterialAssembler
            Get
                If mBomAssembler Is Nothing Then
                    mBomAssembler = New BillOfMaterialAssembler()
                End If
                Return mBomAssembler
            End Get
        End Property

        Private ReadOnly Property BomItemAttributes() As BillOfMaterialAttributes
            Get
                If mBomItemAttributes Is Nothing Then
                    mBomItemAttributes = New BillOfMaterialAttributes(Me.Session)
                End If
                Return mBomItemAttributes
            End Get
        End Property

        ''' <summary>
        ''' Unlike the other helpers this one is Friend and Overridable, so a derived class can
        ''' return its own attributes instance.
        ''' </summary>
        Friend Overridable ReadOnly Property SpecificationAttributes() As SpecificationAttributes
            Get
                If mSpecificationAttributes Is Nothing Then
                    mSpecificationAttributes = New SpecificationAttributes(Me.Session)
                End If
                Return mSpecificationAttributes
            End Get
        End Property

        Private ReadOnly Property Layout() As BusinessLayer.EF.Layout.Layout
            Get
                If mLayout Is Nothing Then
                    mLayout = New BusinessLayer.EF.Layout.Layout(Me.Session)
                End If
                Return mLayout
            End Get
        End Property

        Private ReadOnly Property UnitPropertyHandler As UnitPropertyHandler
            Get
                If _mUnitPropertyHandler Is Nothing Then
                    _mUnitPropertyHandler = New UnitPropertyHandler(Me.Session)
                End If

                Return _mUnitPropertyHandler
            End Get
        End Property

#End Region

        ''' <summary>
        ''' True when at least one info-item row matches all six key parts and has the
        ''' BillOfMaterial display type; with Any, no rows are loaded just to answer the question.
        ''' </summary>
        Public Function IsBomInfofield(aSp As Decimal, aVersion As Decimal, aInfoCard As Decimal, aInfoCardNode As Decimal, aInfoField As Decimal, aInfoFieldNode As Decimal) As Boolean Implements IBillOfMaterial.IsBomInfofield
            Return Me.Session.Context.RndvSpIi.Any(Function(x) x.SP = aSp AndAlso x.SP_VERSION = aVersion AndAlso x.IC = aInfoCard AndAlso x.ICNODE = aInfoCardNode AndAlso x.II = aInfoField AndAlso x.IINODE = aInfoFieldNode AndAlso x.DSP_TP = CInt(DisplayType.BillOfMaterial))
        End Function

        Public Function GetEmptyHeader(ByVal aSpecId As Decimal, ByVal aVersion As Decimal, ByVal aInfoCardId As Decimal, ByVal aInfoCardNodeNumber As Decimal, aInfoFieldId As Decimal, aInfoFieldNodeNumber As Decimal, ByVal aPlantId As Decimal) As BillOfMaterialHeaderDTO Implements IBillOfMaterial.GetEmptyHeader
            Dim lSpecificationEntity = Me.Session.Context.RndvSp.Where(Function(x) x.SP = aSpecId AndAlso x.SP_VERSION = aVersion).FirstOrDefault()
            If lSpecificationEntity Is Nothing Then Throw New BusinessException(String.Format(GetTranslatedException("SpecificationNotExists")))

            ' Only a location whose LO_TYPE equals 1000000 is accepted as the plant; any other id
            ' fails with PlantNotExists.
            Dim lPlantEntity = Me.Session.Context.RndvLo.Where(Function(x) x.LO = aPlantId AndAlso x.LO_TYPE = 1000000).FirstOrDefault()
            If lPlantEntity Is Nothing Then Throw New BusinessException(String.Format(GetTranslatedException("PlantNotExists")))

            ' The info item supplies the field definition for the default layout lookup, the
            ' format and the display rows used for the grid height.
            Dim lInfoItem = Me.Session.Context.RndvSpIi.FindFast(Me.Session.Context, aSpecId, aVersion, aInfoCardId, aInfoCardNodeNumber, aInfoFieldNodeNumber)
            Dim lDefaultLayout = GetDefaultLayoutOfInfoFieldDefinition(lInfoItem.RndvIe, LayoutType.BomItemList)

            ' The specification's material provides the base quantity, unit, conversion factor and
            ' target unit copied into the header.
            Dim lMaterialEntity As RndvMaterial = GetMaterialOfSpecification(lSpecificationEntity.SP)

            ' New headers start as alternative 1 with an empty description and calculation flag
            ' "N". BomUsage is the first usage row the query returns, or the default value if the
            ' usage table is empty. GridHeight subtracts 190 from the display rows, so 600 rows
            ' gives 410.
            Dim lHeader As New BillOfMaterialHeaderDTO With {
                .SP = lSpecificationEntity.SP,
                .SP_Version = lSpecificationEntity.SP_VERSION,
                .Alternative = 1,
                .Description = "",
                .LocationDescription = lPlantEntity.DESCRIPTION,
                .BomUsage = (From x In Me.Session.Context.RndvBomUsage
                            Select x.BOM_USAGE).FirstOrDefault(),
                .BaseQuantity = lMaterialEntity.BASE_QUANTITY,
                .Unit = lMaterialEntity.BASE_UOM,
                .ConversionFactor = lMaterialEntity.BASE_CONV_FACTOR,
                .ToUnit = lMaterialEntity.BASE_TO_UNIT,
                .CalculationFlag = "N",
                .InfoCard = aInfoCardId,
                .InfoCardNodeNumber = aInfoCardNodeNumber,
                .InfoField = aInfoFieldId,
                .InfoFieldNodeNumber = aInfoFieldNodeNumber,
                .Format = lInfoItem.RndvIe.FORMAT,
                .GridHeight = lInfoItem.DSP_ROWS - 190
            }
            ' A default BomItemList layout is required. Without one, the header built above is
            ' discarded and a BusinessException is raised after all the other lookups have already
            ' run.
            If lDefaultLayout IsNot Nothing Then
                lHeader.DefaultLayout = lDefaultLayout.LY
                lHeader.DefaultLayoutVersion = lDefaultLayout.VERSION
            Else
                Throw New BusinessException(GetTranslatedException("BOMItemList"))

            End If

            Return lHeader
        End Function

        ''' <summary>
        ''' Returns one result per requested specification, in input order. A component with a
        ''' disallowed context becomes an error entry instead of an exception, so the rest of the
        ''' batch is still built.
        ''' </summary>
        Public Function GetEmptyBomItems(ByVal aBomHeader As BillOfMaterialHeaderKeyDTO, aSpecsToGet As List(Of BusinessLayer.Interfaces.Belmebex.Model.SpecificationKeysDTO)) As List(Of EmptyBomItemResultDTO) Implements IBillOfMaterial.GetEmptyBomItems
            Dim lEmptyItems As New List(Of EmptyBomItemResultDTO)
            ' The parent specification is looked up once and shared by every component item.
            Dim lParentSpecEntity = Me.Session.Context.RndvSp.FindFast(Me.Session.Context, aBomHeader.SP, aBomHeader.SP_Version)
            ' The context preference is read once per call, so all components are judged against
            ' the same value.
            Dim lContext = BomContextPreference.GetPreference(Me.Session)
            For Each lSpec In aSpecsToGet
                Dim lComponentSpecEntity = Me.Session.Context.RndvSp.FindFast(Me.Session.Context, lSpec.ID, lSpec.Version)
                If HasValidContext(lContext, lComponentSpecEntity) = False Then
                    ' The translated message is filled with the component's SP_VALUE, which is
                    ' also stored as the entry's identifying value.
                    Dim [error] = String.Format(GetTranslatedException("SpcificationWithNotAllowedContext"), lComponentSpecEntity.SP_VALUE)
                    lEmptyItems.Add(New EmptyBomItemResultDTO(lComponentSpecEntity.SP_VALUE, [error]))
                Else
                    lEmptyItems.Add(New EmptyBomItemResultDTO(GetBomItemFromSpecs(aBomHeader, lParentSpecEntity, lComponentSpecEntity)))
                End If
            Next

            Return lEmptyItems
        End Function

        ''' <summary>
        ''' Accepts a component with no context or one matching the preference. With preference 5,
        ''' contexts 5 and NO_CONTEXT pass and context 3 fails.
        ''' </summary>
        Private Function HasValidContext(aPreferredContext As Decimal, aComponentSpec As RndvSp) As Boolean
            Return aComponentSpec.CONTEXT.Equals(BomContextPreference.NO_CONTEXT) OrElse aComponentSpec.CONTEXT.Equals(aPreferredContext)
        End Function

    End Class
End Namespace
