Imports RnD.BusinessLayer.Interfaces.Belmebex.BillOfMaterial
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Common.Enums

Namespace Specification
	''' <summary>
	''' Implementeert de interface <see cref="RnD.BusinessLayer.Interfaces.Belmebex.BillOfMaterial.IBillOfMaterialImplosion">IBillOfMaterialImplosion</see>
	''' </summary>
	Public Class BillOfMaterialImplosion : Inherits BusinessObject : Implements IBillOfMaterialImplosion

		''' <summary> De default constructor.</summary>
		Public Sub New(aSession As ISession(Of RnDConnection))
			MyBase.New(aSession)
		End Sub

		''' <summary>
		''' Functie welke de specificatie(s) met de waarde <paramref name="aSpecValue"/> implodeert. Per gevonden specificatie
		''' wordt de hoogste versie geimplodeerd en worden de resultaten verzameld.
		''' </summary>
		''' <param name="aSpecValue">Specification waar op moet worden geimplodeerd.</param>
		''' <returns><see cref="BillOfMaterialImplosionDTO">Resultaat</see> met het implosie-id en de gevonden item(s). Als er geen specificatie is gevonden, dan is het implosie-id -1 en is de lijst leeg.</returns>
		Public Function Implode(aSpecValue As String, Optional aLocationId? As Decimal = Nothing, Optional aIncludeAlternatives As Boolean = False) As BillOfMaterialImplosionDTO Implements IBillOfMaterialImplosion.Implode

			' Returned unchanged, with -1 and an empty list, when aSpecValue is null or empty or
			' nothing matches.
			Dim lImplosionId = New BillOfMaterialImplosionDTO() With {.ImplosionId = -1, .Results = New List(Of BillOfMaterialImplosionItemDTO)}

			If Not String.IsNullOrEmpty(aSpecValue) Then
				' One entry per SP and CONTEXT pair, keeping its highest SP_VERSION; versions 1, 2
				' and 3 of one pair give a single entry with version 3.
				Dim lSpecifications = (From x In Me.Session.Context.RndvSp Where x.SP_VALUE = aSpecValue).GroupBy(Function(x) New With {Key x.SP, Key x.CONTEXT}).Select(Function(x) New With {x.Key.SP, .SP_VERSION = x.Max(Function(y) y.SP_VERSION)}).ToList

				If lSpecifications.Any() Then

					' Drawn only when a specification matched, so an empty lookup keeps -1; every
					' procedure call below writes under this one number.
					lImplosionId.ImplosionId = Me.SequenceGenerator.GetSequence(Of RndvBomImplosion)()

					For Each sp In lSpecifications

						' The procedure takes the alternatives flag as the string "1" or "0"; a
						' missing location is passed as Nothing.
						Me.Session.Context.RndprBomImplosion(lImplosionId.ImplosionId, sp.SP, sp.SP_VERSION, aLocationId, If(aIncludeAlternatives, "1", "0"))

					Next

					lImplosionId.Results.AddRange((From x In Me.Session.Context.RndvBomImplosion Where x.IMPLOSION_ID = lImplosionId.ImplosionId).Select(BillOfMaterialImplosionAssembler.RndvBomImplosion_Dto).ToList)

				End If

			End If
			Return lImplosionId

		End Function

	End Class

End Namespace
