' Holds the unit and quantity helpers for strategies that compute quantities across a
' bill-of-material explosion tree. Subclasses implement CalculateQuantities. They lean on
' ConvertToOtherUnit, which converts by the converter's unit tables or else by a manual factor and
' alternative unit stored on the quantity. GetProportion builds on ConvertToOtherUnit to express
' one quantity as a percentage of another. HasErrors and HasWarnings walk the whole tree
' depth-first and stop at the first message they find.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.Belmebex.BillOfMaterial
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace CalculationStrategy


Partial Public MustInherit Class BaseQuantityCalculationStrategy : Inherits BusinessObject
    Implements IBoMExplosionQuantityCalculationStrategy

    ''' <summary>
    ''' What an item of a BOM explosion is, as the explosion hands it to ExecuteExplosionItemActions.
    ''' </summary>
    Public Enum ExplosionItemType
        ''' <summary>
        ''' The specification the explosion starts from.
        ''' </summary>
        Self
        ''' <summary>
        ''' A bill of material.
        ''' </summary>
        Bom
        ''' <summary>
        ''' An item with a BOM header at its own location, exploded further.
        ''' </summary>
        Mix
        ''' <summary>
        ''' An item with no BOM header at its location.
        ''' </summary>
        RawMaterial
        ''' <summary>
        ''' A specification item.
        ''' </summary>
        Specification
    End Enum

    ''' <summary>
    ''' Created on first use through UnitConverter and reused for the rest of this strategy's
    ''' lifetime.
    ''' </summary>
    Private Property mConverter As Common.UnitConverter
    ''' <summary>
    ''' Kept only to be exposed through QuantityFormat; nothing in this class formats with it.
    ''' </summary>
    Private mFormat As String

    Public Sub New(aSession As Interfaces.ISession(Of RnDConnection), Optional aQuantityFormat As String = "F.3")
        MyBase.New(aSession)
        Me.mFormat = aQuantityFormat
    End Sub

    ''' <summary>
    ''' Checks the node first, then recurses into each child, so an error anywhere below the root
    ''' returns True.
    ''' </summary>
    Public Shared Function HasErrors(aRootExplosionItem As BillOfMaterialExplosionItemDTO) As Boolean
        If Not String.IsNullOrEmpty(aRootExplosionItem.ExplosionError) Then Return True
        For Each item In aRootExplosionItem.Items
            If HasErrors(item) Then Return True
        Next
        Return False
    End Function

    Public Shared Function HasWarnings(aRootExplosionItem As BillOfMaterialExplosionItemDTO) As Boolean
        If Not String.IsNullOrEmpty(aRootExplosionItem.ExplosionWarning) Then Return True
        For Each item In aRootExplosionItem.Items
            If HasWarnings(item) Then Return True
        Next
        Return False
    End Function

    Public ReadOnly Property QuantityFormat As String

        Get
            Return mFormat
        End Get

    End Property

    Public ReadOnly Property UnitConverter As Common.UnitConverter

        Get
            ' Lazily built from the session, so strategies that never convert units never create a
            ' converter.
            If mConverter Is Nothing Then
                mConverter = New Common.UnitConverter(Me.Session)
            End If
            Return mConverter
        End Get

    End Property

    ''' <summary>
    ''' Throws a BusinessException with a translated message when no specification context row has
    ''' this SP, or when that row's MA has no material. The version argument is not used in the
    ''' lookup.
    ''' </summary>
    Friend Function GetMaterial(aSP As Decimal, aSpVersion As Decimal?) As RndvMaterial
        Dim lSC = From spcontext In Me.Session.Context.RndvSpContext
                             Where spcontext.SP = aSP
        Dim lSp = lSC.FirstOrDefault
        If lSp Is Nothing Then Throw New BusinessException(GetTranslatedException("SpecificationContext"))
        Dim lMaterial = Me.Session.Context.RndvMaterial.FindFast(Me.Session.Context, lSp.MA)
        If lMaterial Is Nothing Then Throw New BusinessException(GetTranslatedException("MaterialNotFound"))
        Return lMaterial
    End Function

    ''' <summary>
    ''' Returns the actual quantity as a percent of the base quantity. Example: if the converter
    ''' maps 500 g to 0.5 kg and the base is 2 kg, the result is 0.5 × 100 / 2 = 25. A base value of
    ''' Nothing yields Nothing, and a base value of zero makes the division throw.
    ''' </summary>
    Friend Function GetProportion(aActualQuantity As QuantityDTO, aBaseQuantity As QuantityDTO) As Decimal?
        Dim lNewValueBase As Decimal?
        Dim lNewValueToUnit As Decimal?
        Try
            lNewValueBase = ConvertToOtherUnit(aActualQuantity, aBaseQuantity.Unit).Value * 100
            lNewValueToUnit = aBaseQuantity.Value
            Return lNewValueBase / lNewValueToUnit
        Catch ex As Exceptions.UnitConversionException

            ' Fallback: when the actual quantity cannot reach the base unit but the base quantity
            ' has a manual rule, the base is converted into the actual quantity's unit instead,
            ' and the ratio is taken there.
            If HasManualConversionRule(aBaseQuantity) Then
                Try

                    lNewValueToUnit = ConvertToOtherUnit(aBaseQuantity, aActualQuantity.Unit).Value
                    lNewValueBase = aActualQuantity.Value * 100
                    Return lNewValueBase / lNewValueToUnit
                Catch ex2 As Exceptions.UnitConversionException
                    Throw
                End Try

            Else
                Throw
            End If


        End Try
    End Function

    ''' <summary>
    ''' Returns a new QuantityDTO and never changes the input. Conversion goes directly through the
    ''' converter if it can. Otherwise it goes through the quantity's manual factor and alternative
    ''' unit. If neither works, it throws UnitConversionException.
    ''' </summary>
    Friend Function ConvertToOtherUnit(aQuantity As QuantityDTO, aToUnit As String) As QuantityDTO
        Dim lQuantityDTO = New QuantityDTO

        If aToUnit <> aQuantity.Unit Then
            If UnitConverter.CanConvert(aQuantity.Unit, aToUnit) Then
                ' A missing value is converted as 0, so the result holds a number rather than
                ' Nothing.
                lQuantityDTO.Value = UnitConverter.Convert(aQuantity.Unit, If(aQuantity.Value.HasValue, aQuantity.Value.Value, 0D), aToUnit)
                lQuantityDTO.Unit = aToUnit
            Else
                If HasManualConversionRule(aQuantity) AndAlso UnitConverter.CanConvert(aQuantity.AlternativeUnit, aToUnit) Then
                    ' Example: 4 pieces with factor 0.25 and alternative unit kg become 1 kg,
                    ' which is then converted into the target unit. The result carries no manual
                    ' rule of its own.
                    Dim lValue As Decimal? = (aQuantity.Value * aQuantity.ConversionFactor)
                    lQuantityDTO.Value = UnitConverter.Convert(aQuantity.AlternativeUnit, If(lValue, 0), aToUnit)
                    lQuantityDTO.Unit = aToUnit
                    lQuantityDTO.ConversionFactor = Nothing
                    lQuantityDTO.AlternativeUnit = Nothing
                Else
                    Throw New Exceptions.UnitConversionException(aQuantity.Unit, aToUnit)
                End If
            End If
        Else
            ' With equal units only the value and unit are copied. Any conversion factor or
            ' alternative unit on the input is not carried over.
            lQuantityDTO.Value = aQuantity.Value
            lQuantityDTO.Unit = aQuantity.Unit
        End If
        Return lQuantityDTO
    End Function

    Friend Function HasUnit(aMaterial As RndvMaterial) As Boolean
        Return Not String.IsNullOrEmpty(aMaterial.BASE_UOM)
    End Function

    ''' <summary>
    ''' The three overloads agree that a manual rule needs both a factor and a non-empty target
    ''' unit. A factor alone does not count.
    ''' </summary>
    Friend Function HasManualConversionRule(aQuantityAndUnit As QuantityDTO) As Boolean
        Return aQuantityAndUnit.ConversionFactor.HasValue AndAlso Not String.IsNullOrEmpty(aQuantityAndUnit.AlternativeUnit)
    End Function

    Friend Function HasManualConversionRule(aMaterial As RndvMaterial) As Boolean
        Return aMaterial.BASE_CONV_FACTOR.HasValue AndAlso Not String.IsNullOrEmpty(aMaterial.BASE_TO_UNIT)
    End Function

    Friend Function HasManualConversionRule(aBomExplosionItem As BillOfMaterialExplosionItemDTO) As Boolean
        Return aBomExplosionItem.ConversionFactor.HasValue AndAlso Not String.IsNullOrEmpty(aBomExplosionItem.ToUnit)
    End Function

    ''' <summary>
    ''' The item names a unit to convert to that the unit tables reach from its own unit (no manual factor needed).
    ''' </summary>
    Friend Function HasAutomaticConversionRule(aBomExplosionItem As BillOfMaterialExplosionItemDTO) As Boolean
        ' All three checks are needed. Empty units short-circuit before the converter is asked.
        Return Not String.IsNullOrEmpty(aBomExplosionItem.ToUnit) AndAlso Not String.IsNullOrEmpty(aBomExplosionItem.Unit) AndAlso UnitConverter.CanConvert(aBomExplosionItem.Unit, aBomExplosionItem.ToUnit)
    End Function

    Public MustOverride Sub CalculateQuantities(aRootExplosionItem As BillOfMaterialExplosionItemDTO, aBaseQuantity As QuantityDTO) Implements IBoMExplosionQuantityCalculationStrategy.CalculateQuantities
End Class

End Namespace
