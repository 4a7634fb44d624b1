' Computes nutritional values for one specification version and returns them with the explosion's
' status. CalculateNutritionalValues first resolves the context through GetNutritionalContext, so
' a missing specification or nutritional grid throws before any bill of material is exploded. It
' then resolves the regulatory explosion root, builds explosion parameters from that root's bill
' of material header, and explodes it with a nutritional strategy. The nutritional parameters the
' strategy collects are returned with their units translated.
Imports System.Linq.Expressions
Imports PostSharp.Extensibility
Imports RnD.BusinessLayer.Interfaces.Exceptions
Imports RnD.BusinessLayer.Interfaces.Belmebex.BillOfMaterial
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Unit
Imports RnD.Model.EF

Namespace Specification

''' <summary>
''' Bill of material explosion by specification.
''' </summary>
Public Class NutritionalCalculation
    Inherits BillOfMaterialExplosion
    Implements INutritionalCalculation

    Private mNutritionalConfiguration As NutritionalConfiguration

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="aSession">Session.</param>
    Public Sub New(ByVal aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' Executes the nutritional calculation.
    ''' </summary>
    ''' <param name="aSP">Specification Id.</param>
    ''' <param name="aVersion">Specification version.</param>
    ''' <param name="aPPSGLevel">PPSG level.</param>
    ''' <returns>Nutritional calculation in "calculation result dto" format.</returns>
    Public Function CalculateNutritionalValues(ByVal aSP As Decimal, ByVal aVersion As Decimal, ByVal aPPSGLevel As PPSGLevel, Optional ByVal aCalculationDate? As DateTimeOffset = Nothing) As NutritionalCalculationResultDTO Implements INutritionalCalculation.CalculateNutritionalValues
        ' One configuration, built from the PPSG level and specification, both selects the
        ' explosion root and is handed to the strategy.
        Dim lNutritionalConfiguration As New NutritionalConfiguration(Session, aPPSGLevel, aSP)

        ' ExplosionIsValid starts True and is only ever cleared later, never set back.
        Dim lResult As New NutritionalCalculationResultDTO With {
            .NutritionalParameters = New List(Of NutritionalParameterDTO),
            .NutritionalContext = GetNutritionalContext(aSP, aVersion),
            .ExplosionIsValid = True
        }

        ' The calculation date chooses the root. The explosion parameters below are stamped with
        ' the calculation date, or with the current time when none is given.
        Dim lRegulatoryExplosionRoot = lNutritionalConfiguration.FindRegulatoryExplosionRoot(aSP, aVersion, aCalculationDate)
        ' Only these five header fields are carried into the returned root.
        lResult.ExplosionRoot = New RegulatorySpecificationHeaderDTO With {.ID = lRegulatoryExplosionRoot.SpecificationHeader.ID, .Version = lRegulatoryExplosionRoot.SpecificationHeader.Version, .SpecificationValue = lRegulatoryExplosionRoot.SpecificationHeader.SpecificationValue, .Context = lRegulatoryExplosionRoot.SpecificationHeader.Context, .ContextDescription = lRegulatoryExplosionRoot.SpecificationHeader.ContextDescription}
        ' The explosion starts from the root's bill of material header values, not directly from
        ' aSP and aVersion.
        Dim lRegulatoryExplosionParams = New BillOfMaterialExplosionParametersDTO With {
            .SP = lRegulatoryExplosionRoot.BillofMaterialHeader.SP,
            .SP_Version = lRegulatoryExplosionRoot.BillofMaterialHeader.SP_Version,
            .Location = lRegulatoryExplosionRoot.BillofMaterialHeader.Location,
            .Alternative = lRegulatoryExplosionRoot.BillofMaterialHeader.Alternative,
            .BomUsage = lRegulatoryExplosionRoot.BillofMaterialHeader.BomUsage,
            .ExplosionDate = If(aCalculationDate.HasValue, aCalculationDate.Value.LocalDateTime, DateTime.Now)
        }
        ' Main unit and quantity must be set on the parameters before Explode reads them.
        Me.SetMainUnitAndQuantity(lRegulatoryExplosionParams, lRegulatoryExplosionRoot.BillofMaterialHeader)

        ' The strategy collects nutritional parameters while the explosion runs; they are read
        ' back from it after Explode returns.
        Dim lStrategy = New BoMExplosionQuantityCalculation.NutritionalCalculationStrategy(Session, lNutritionalConfiguration, "F.3")
        Dim lExplosionResult = Me.Explode(lRegulatoryExplosionParams, lStrategy, False)

        ' Errors do not throw: the result is still returned, only marked invalid.
        If (CalculationStrategy.BaseQuantityCalculationStrategy.HasErrors(lExplosionResult)) Then
            lResult.ExplosionIsValid = False
        End If

        ' Warnings mark a partial roll-up; a result can be both invalid and partial.
        If (CalculationStrategy.BaseQuantityCalculationStrategy.HasWarnings(lExplosionResult)) Then
            lResult.IsPartialRollUp = True
        End If

        Dim lUnitHandler As New UnitPropertyHandler(Session)
        ' Replaces the empty list set at construction with the strategy's own list.
        lResult.NutritionalParameters = lStrategy.NutritionalParameters
        ' Units are overwritten in place on the strategy's parameter objects.
        For Each Param In lResult.NutritionalParameters
            Param.Unit = lUnitHandler.GetTranslatedUnit(Param.Unit)
        Next
        Return lResult

    End Function

    Private Function GetNutritionalContext(ByVal aSP As Decimal, ByVal aVersion As Decimal) As NutritionalContextDTO
        ' Takes the first row matching both specification and version; no match throws the
        ' not-found exception below.
        Dim lSpecification As RndvSp = Session.Context.RndvSp.FirstOrDefault(Function(x) x.SP = aSP AndAlso x.SP_VERSION = aVersion)

        If (lSpecification Is Nothing) Then
            Throw New BusinessException(String.Format(GetTranslatedException(NameOf(TranslationKeysExceptions.SpecificationIdVersionNotFound)), aSP, aVersion))
        End If

        Dim lResult As New NutritionalContextDTO() With {
            .SpecID = aSP,
            .SpecValue = lSpecification.SP_VALUE,
            .SpecVersion = aVersion
        }

        ' A separate configuration from the one used for the explosion, created with the True
        ' flag.
        Dim lNutritionalConfig As New NutritionalConfiguration(Session, True)

        Dim lGridConfiguration As NutritionalGridConfigurationDTO = lNutritionalConfig.GetNutritionalParameterProfileGrid(aSP, aVersion)
        ' Both the grid and its info field must exist, otherwise no context can be built.
        If (lGridConfiguration Is Nothing OrElse lGridConfiguration.ParameterProfileGridInfoField Is Nothing) Then
            Throw New BusinessException(String.Format(GetTranslatedException(NameOf(TranslationKeysExceptions.NutritionalGridNotFound)), lResult.SpecValue, aSP, aVersion))
        End If

        lResult.InfoCard = lGridConfiguration.ParameterProfileGridInfoField.InfoCard
        lResult.InfoCardNodeNumber = lGridConfiguration.ParameterProfileGridInfoField.InfoCardNodeNumber
        ' ID and InfoFieldNodeNumber must have values here, since reading .Value on an empty
        ' nullable throws.
        lResult.InfoField = lGridConfiguration.ParameterProfileGridInfoField.ID.Value
        lResult.InfoFieldNodeNumber = lGridConfiguration.ParameterProfileGridInfoField.InfoFieldNodeNumber.Value
        ' The value column is returned as its string form.
        lResult.ValuePropertyName = lGridConfiguration.ValueColumn.ToString()

        Return lResult
    End Function

End Class
End Namespace
