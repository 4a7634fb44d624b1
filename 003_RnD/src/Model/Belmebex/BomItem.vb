' Holds one component line of a bill of materials, together with the parent's keys (SP, version,
' alternative, usage). It also holds the component's quantity, limits, unit conversion, scrap and
' flags. One constructor fills every property from its arguments and gives Yield a default. The
' other chains to it and then replaces Yield. Some arguments land under other names: componentSp,
' componentMaterialValue and componentSpVersion fill BomItemId, BomItemDescription and
' BomItemVersion.
Imports RnD.Common.Enums

Namespace Model.Belmebex
	Public Class BomItem
		''' <summary>
		''' Does not set ItemNumber or ComponentDescription, so they start at 0 and Nothing. The
		''' argument order differs from the order of the assignments below, so callers must follow
		''' this signature and not the property list.
		''' </summary>
		Public Sub New(ByVal sp As Decimal?, materialValue As String, sp_version As Decimal?, ByVal alternative As Decimal?, bomUsage As Decimal?,
					   componentSp As Decimal, componentMaterialValue As String, componentSpVersion As Decimal?, componentLocation As Decimal,
					   componentLocationShortDescription As String, componentUniqueId As Decimal, enableUnitEditing As Boolean,
					   ByVal assemblyScrap As Decimal?, componentScrap As Decimal?, leadTimeOffset As Decimal?, itemCategory As String,
					   issueLocation As String, bomItemType As String, operationalStep As Decimal?, ByVal code As String, alternativeGroup As String,
					   alternativePriority As Decimal, relevencyToCosting As Boolean, bulkMaterial As Boolean, fixedQuantity As Boolean,
					   makeUp As NullableBool, sequence As Decimal, quantity As Decimal?, minimumQuantity As Decimal?, maximumQuantity As Decimal?,
					   unit As String, conversionFactor As Decimal?, toUnit As String, calculationFlag As Boolean)
			Me.SP = sp
			Me.MaterialValue = materialValue
			Me.SP_Version = sp_version
			Me.Alternative = alternative
			Me.BomUsage = bomUsage
			' componentSp is a plain Decimal, so BomItemId always has a value after construction
			' even though its type allows Nothing.
			Me.BomItemId = New Decimal?(componentSp)
			Me.BomItemDescription = componentMaterialValue
			Me.BomItemVersion = componentSpVersion
			Me.ComponentLocation = componentLocation
			Me.ComponentLocationShortDescription = componentLocationShortDescription
			Me.ComponentUniqueId = componentUniqueId
			Me.Quantity = quantity
			Me.EnableUnitEditing = enableUnitEditing
			Me.AssemblyScrap = assemblyScrap
			Me.ComponentScrap = componentScrap
			Me.LeadTimeOffset = leadTimeOffset
			Me.ItemCategory = itemCategory
			Me.IssueLocation = issueLocation
			Me.BomItemType = bomItemType
			Me.OperationalStep = operationalStep
			Me.Code = code
			Me.AlternativeGroup = alternativeGroup
			Me.AlternativePriority = alternativePriority
			Me.RelevencyToCosting = relevencyToCosting
			Me.BulkMaterial = bulkMaterial
			Me.FixedQuantity = fixedQuantity
			Me.MakeUp = makeUp
			Me.Sequence = sequence
			Me.MinimumQuantity = minimumQuantity
			Me.MaximumQuantity = maximumQuantity
			Me.Unit = unit
			Me.ConversionFactor = conversionFactor
			Me.ToUnit = toUnit
			Me.CalculationFlag = calculationFlag
			' A yield of 100 is the default whenever the caller gives none; the other constructor
			' overwrites it afterwards.
			Me.Yield = 100
		End Sub

		''' <summary>
		''' Chains to the first constructor so all shared assignments live in one place, then
		''' overrides the default. Passing 80 first sets Yield to 100 and then to 80.
		''' </summary>
		Public Sub New(ByVal sp As Decimal?, materialValue As String, sp_version As Decimal?, ByVal alternative As Decimal?, bomUsage As Decimal?,
					   componentSp As Decimal, componentMaterialValue As String, componentSpVersion As Decimal?, componentLocation As Decimal,
					   componentLocationShortDescription As String, componentUniqueId As Decimal, enableUnitEditing As Boolean,
					   ByVal assemblyScrap As Decimal?, componentScrap As Decimal?, leadTimeOffset As Decimal?, itemCategory As String,
					   issueLocation As String, bomItemType As String, operationalStep As Decimal?, ByVal code As String, alternativeGroup As String,
					   alternativePriority As Decimal, relevencyToCosting As Boolean, bulkMaterial As Boolean, fixedQuantity As Boolean,
					   makeUp As NullableBool, sequence As Decimal, quantity As Decimal?, minimumQuantity As Decimal?, maximumQuantity As Decimal?,
					   unit As String, conversionFactor As Decimal?, toUnit As String, calculationFlag As Boolean, yield As Decimal)
			Me.New(sp, materialValue, sp_version, alternative, bomUsage, componentSp, componentMaterialValue, componentSpVersion,
				   componentLocation, componentLocationShortDescription, componentUniqueId, enableUnitEditing, assemblyScrap, componentScrap,
				   leadTimeOffset, itemCategory, issueLocation, bomItemType, operationalStep, code, alternativeGroup, alternativePriority,
				   relevencyToCosting, bulkMaterial, fixedQuantity, makeUp, sequence, quantity, minimumQuantity, maximumQuantity, unit,
				   conversionFactor, toUnit, calculationFlag)
			' Must come after the chained call, because that call has just set Yield to 100.
			Me.Yield = yield
		End Sub

		Public Property SP As Decimal?
		Public Property MaterialValue As String
		Public Property SP_Version As Decimal?
		Public Property Alternative As Decimal?
		Public Property BomUsage As Decimal?
		''' <summary>
		''' Not set by either constructor; a caller must assign it.
		''' </summary>
		Public Property ItemNumber() As Decimal
		Public Property ComponentLocation As Decimal
		Public Property ComponentLocationShortDescription As String
		''' <summary>
		''' Not set by either constructor; the component text passed in goes to BomItemDescription
		''' instead.
		''' </summary>
		Public Property ComponentDescription As String
		Public Property ComponentUniqueId As Decimal
		Public Property EnableUnitEditing As Boolean
		Public Property AssemblyScrap As Decimal?
		Public Property ComponentScrap As Decimal?
		Public Property LeadTimeOffset As Decimal?
		Public Property ItemCategory As String
		Public Property IssueLocation As String
		Public Property BomItemType As String
		Public Property OperationalStep As Decimal?
		Public Property Code As String
		Public Property AlternativeGroup As String
		Public Property AlternativePriority As Decimal
		Public Property RelevencyToCosting As Boolean
		Public Property BulkMaterial As Boolean
		Public Property FixedQuantity As Boolean
		Public Property MakeUp As NullableBool
		Public Property Sequence As Decimal
		Public Property BomItemId As Decimal?
		Public Property BomItemVersion As Decimal?
		Public Property BomItemDescription As String
		Public Property Quantity As Decimal?
		Public Property MinimumQuantity As Decimal?
		Public Property MaximumQuantity As Decimal?
		Public Property Unit As String
		Public Property ConversionFactor As Decimal?
		Public Property ToUnit As String
		Public Property CalculationFlag As Boolean
		Public Property Yield() As Decimal
	End Class
End Namespace
