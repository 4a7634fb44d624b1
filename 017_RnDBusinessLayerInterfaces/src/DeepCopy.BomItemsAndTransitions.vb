' Creates copies of item, category, translation and status-transition data objects, either as a
' new instance or by writing one instance's values into another that already exists. Each type
' region offers up to two overloads of the shared Copy method. The single-argument overload builds
' a fresh object from the source. The overload with a target and a trailing counter array first
' passes the counter through HandleCounter and ShouldBreak, then assigns the source's properties
' onto the caller's target and returns that same target. Every property is copied by plain
' assignment, so a property that holds an object or collection leaves source and copy pointing at
' the same instance.
Imports RnD.BusinessLayer.Interfaces.Model

Partial Public Class DeepCopy

#Region " Category "

    ''' <summary>
    ''' Writes Category and Description from source onto an existing target and hands back that
    ''' target. The counter can be left out at the call site; a ParamArray that gets no arguments
    ''' arrives as an empty array, not Nothing.
    ''' </summary>
    Public Shared Function Copy(source As CategoryDTO, target As CategoryDTO, ParamArray counter() As Integer) As CategoryDTO
        ' HandleCounter's result replaces the local parameter only, because the array reference is
        ' passed ByVal. ShouldBreak on the next line therefore sees whatever array HandleCounter
        ' returned, and the caller's own variable still points at its original array.
        counter = HandleCounter(counter)
        ' The counter check runs before the null checks, so when ShouldBreak returns True the
        ' result is Nothing even if both objects are present, and target is left unchanged.
        If ShouldBreak(counter) Then Return Nothing
        ' When either argument is Nothing, no target is created and nothing is written. The caller
        ' gets Nothing, the same value a ShouldBreak stop returns, so a Nothing result alone does
        ' not show which of the two cases happened.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.Category = source.Category
        target.Description = source.Description
        ' Returns the caller's own instance, not a new one, so code holding a reference to target
        ' sees the changes whether or not it uses the return value.
        Return target
    End Function


#End Region

#Region " Translation "
    ''' <summary>
    ''' Builds a new TranslationDTO from source, or returns Nothing for a Nothing source; there is
    ''' no counter check on this path.
    ''' </summary>
    Public Shared Function Copy(source As TranslationDTO) As TranslationDTO
        If source Is Nothing Then Return Nothing
        ' The object initializer runs after the parameterless constructor. The two listed
        ' properties take the source's values, and any other property keeps whatever the
        ' constructor gave it. LocalizedProperties is assigned, not cloned, so if it holds a
        ' collection the new DTO and the source share it.
        Dim _result As New TranslationDTO With {
                .LanguageId = source.LanguageId,
                .LocalizedProperties = source.LocalizedProperties
            }

        Return _result
    End Function
    ''' <summary>
    ''' In-place version of the translation copy. It follows the same order as the other target
    ''' overloads: counter handling first, then a Nothing check on both arguments, then assignment.
    ''' </summary>
    Public Shared Function Copy(source As TranslationDTO, target As TranslationDTO, ParamArray counter() As Integer) As TranslationDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.LanguageId = source.LanguageId
        ' Plain assignment: after this line, changing the contents of target.LocalizedProperties
        ' through either object is visible from the other one whenever the property holds a
        ' reference type.
        target.LocalizedProperties = source.LocalizedProperties
        Return target
    End Function
#End Region

#Region " BillOfMaterialItemFullSubstitutionDTO "
    ''' <summary>
    ''' Makes a new substitution item carrying the widest property list in this file. It contains
    ''' the 45 core item properties, the 8 properties from Location to ObjectType, and then
    ''' Attributes and InfoCards, 55 in all. A Nothing source yields Nothing.
    ''' </summary>
    Public Shared Function Copy(source As BillOfMaterialItemFullSubstitutionDTO) As BillOfMaterialItemFullSubstitutionDTO
        If source Is Nothing Then Return Nothing
        ' Properties are listed in the same order as in the other three item overloads, which
        ' makes differences between the lists easy to spot. A property added to the DTO is not
        ' copied unless it is added here and in the in-place overload below.
        Dim _result As New BillOfMaterialItemFullSubstitutionDTO With {
                .SP = source.SP,
                .MaterialValue = source.MaterialValue,
                .SP_Version = source.SP_Version,
                .Alternative = source.Alternative,
                .BomUsage = source.BomUsage,
                .ItemNumber = source.ItemNumber,
                .ComponentSp = source.ComponentSp,
                .ComponentMaterialValue = source.ComponentMaterialValue,
                .ComponentSpVersion = source.ComponentSpVersion,
                .ComponentLocation = source.ComponentLocation,
                .ComponentLocationShortDescription = source.ComponentLocationShortDescription,
                .ComponentDescription = source.ComponentDescription,
                .ComponentUniqueId = source.ComponentUniqueId,
                .Quantity = source.Quantity,
                .StringQuantity = source.StringQuantity,
                .StringConversionQuantity = source.StringConversionQuantity,
                .StringMinimumQuantity = source.StringMinimumQuantity,
                .StringMaximumQuantity = source.StringMaximumQuantity,
                .StringComponentScrap = source.StringComponentScrap,
                .Format = source.Format,
                .Unit = source.Unit,
                .EnableUnitEditing = source.EnableUnitEditing,
                .ConversionFactor = source.ConversionFactor,
                .ToUnit = source.ToUnit,
                .AssemblyScrap = source.AssemblyScrap,
                .ComponentScrap = source.ComponentScrap,
                .LeadTimeOffset = source.LeadTimeOffset,
                .ItemCategory = source.ItemCategory,
                .IssueLocation = source.IssueLocation,
                .CalculationFlag = source.CalculationFlag,
                .BomItemType = source.BomItemType,
                .OperationalStep = source.OperationalStep,
                .MinimumQuantity = source.MinimumQuantity,
                .MaximumQuantity = source.MaximumQuantity,
                .Code = source.Code,
                .AlternativeGroup = source.AlternativeGroup,
                .AlternativePriority = source.AlternativePriority,
                .RelevencyToCosting = source.RelevencyToCosting,
                .BulkMaterial = source.BulkMaterial,
                .FixedQuantity = source.FixedQuantity,
                .Yield = source.Yield,
                .MakeUp = source.MakeUp,
                .ConversionQuantity = source.ConversionQuantity,
                .StringConversionFactor = source.StringConversionFactor,
                .ComponentSpSType = source.ComponentSpSType,
                .Location = source.Location,
                .InfoCardId = source.InfoCardId,
                .InfoCardNodeNumber = source.InfoCardNodeNumber,
                .InfoFieldId = source.InfoFieldId,
                .InfoFieldNodeNumber = source.InfoFieldNodeNumber,
                .Notes = source.Notes,
                .IsNewEntity = source.IsNewEntity,
                .ObjectType = source.ObjectType,
                .Attributes = source.Attributes,
                .InfoCards = source.InfoCards
            }

        ' The new instance is independent of source only for properties holding value types or
        ' immutable values; Attributes and InfoCards are assigned by reference.
        Return _result
    End Function
    ''' <summary>
    ''' Copies the same 55 properties onto an existing target in the same order as the initializer
    ''' above. Properties of target that are not in this list keep their current values. The result
    ''' is target itself, or Nothing on a ShouldBreak stop or a Nothing argument.
    ''' </summary>
    Public Shared Function Copy(source As BillOfMaterialItemFullSubstitutionDTO, target As BillOfMaterialItemFullSubstitutionDTO, ParamArray counter() As Integer) As BillOfMaterialItemFullSubstitutionDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        ' Both arguments are checked after the counter, so a Nothing target never causes an
        ' exception here; the method just returns Nothing without creating anything.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.SP = source.SP
        target.MaterialValue = source.MaterialValue
        target.SP_Version = source.SP_Version
        target.Alternative = source.Alternative
        target.BomUsage = source.BomUsage
        target.ItemNumber = source.ItemNumber
        target.ComponentSp = source.ComponentSp
        target.ComponentMaterialValue = source.ComponentMaterialValue
        target.ComponentSpVersion = source.ComponentSpVersion
        target.ComponentLocation = source.ComponentLocation
        target.ComponentLocationShortDescription = source.ComponentLocationShortDescription
        target.ComponentDescription = source.ComponentDescription
        target.ComponentUniqueId = source.ComponentUniqueId
        target.Quantity = source.Quantity
        target.StringQuantity = source.StringQuantity
        target.StringConversionQuantity = source.StringConversionQuantity
        target.StringMinimumQuantity = source.StringMinimumQuantity
        target.StringMaximumQuantity = source.StringMaximumQuantity
        target.StringComponentScrap = source.StringComponentScrap
        target.Format = source.Format
        target.Unit = source.Unit
        target.EnableUnitEditing = source.EnableUnitEditing
        target.ConversionFactor = source.ConversionFactor
        target.ToUnit = source.ToUnit
        target.AssemblyScrap = source.AssemblyScrap
        target.ComponentScrap = source.ComponentScrap
        target.LeadTimeOffset = source.LeadTimeOffset
        target.ItemCategory = source.ItemCategory
        target.IssueLocation = source.IssueLocation
        target.CalculationFlag = source.CalculationFlag
        target.BomItemType = source.BomItemType
        target.OperationalStep = source.OperationalStep
        target.MinimumQuantity = source.MinimumQuantity
        target.MaximumQuantity = source.MaximumQuantity
        target.Code = source.Code
        target.AlternativeGroup = source.AlternativeGroup
        target.AlternativePriority = source.AlternativePriority
        target.RelevencyToCosting = source.RelevencyToCosting
        target.BulkMaterial = source.BulkMaterial
        target.FixedQuantity = source.FixedQuantity
        target.Yield = source.Yield
        target.MakeUp = source.MakeUp
        target.ConversionQuantity = source.ConversionQuantity
        target.StringConversionFactor = source.StringConversionFactor
        target.ComponentSpSType = source.ComponentSpSType
        target.Location = source.Location
        target.InfoCardId = source.InfoCardId
        target.InfoCardNodeNumber = source.InfoCardNodeNumber
        target.InfoFieldId = source.InfoFieldId
        target.InfoFieldNodeNumber = source.InfoFieldNodeNumber
        target.Notes = source.Notes
        target.IsNewEntity = source.IsNewEntity
        target.ObjectType = source.ObjectType
        ' Attributes and InfoCards are the two properties that set this overload apart from the
        ' plain item copy. Both are assigned as references, so target ends up sharing them with
        ' source rather than holding its own copies.
        target.Attributes = source.Attributes
        target.InfoCards = source.InfoCards
        ' Returning target allows a call such as Copy(a, b).Quantity to be chained, but only after
        ' checking the result against Nothing, because of the early returns above.
        Return target
    End Function

#End Region

#Region " BillOfMaterialItemFullDTO "

    ''' <summary>
    ''' Builds a new full item with the core properties, the Location to ObjectType group, and
    ''' Attributes, 54 in all. Unlike the substitution overload it does not list InfoCards.
    ''' </summary>
    Public Shared Function Copy(source As BillOfMaterialItemFullDTO) As BillOfMaterialItemFullDTO
        If source Is Nothing Then Return Nothing
        ' Overload resolution picks the method by the declared type of the argument at compile
        ' time. An object held in a variable of this type is therefore copied with this list, even
        ' if the object exposes more properties.
        Dim _result As New BillOfMaterialItemFullDTO With {
                .SP = source.SP,
                .MaterialValue = source.MaterialValue,
                .SP_Version = source.SP_Version,
                .Alternative = source.Alternative,
                .BomUsage = source.BomUsage,
                .ItemNumber = source.ItemNumber,
                .ComponentSp = source.ComponentSp,
                .ComponentMaterialValue = source.ComponentMaterialValue,
                .ComponentSpVersion = source.ComponentSpVersion,
                .ComponentLocation = source.ComponentLocation,
                .ComponentLocationShortDescription = source.ComponentLocationShortDescription,
                .ComponentDescription = source.ComponentDescription,
                .ComponentUniqueId = source.ComponentUniqueId,
                .Quantity = source.Quantity,
                .StringQuantity = source.StringQuantity,
                .StringConversionQuantity = source.StringConversionQuantity,
                .StringMinimumQuantity = source.StringMinimumQuantity,
                .StringMaximumQuantity = source.StringMaximumQuantity,
                .StringComponentScrap = source.StringComponentScrap,
                .Format = source.Format,
                .Unit = source.Unit,
                .EnableUnitEditing = source.EnableUnitEditing,
                .ConversionFactor = source.ConversionFactor,
                .ToUnit = source.ToUnit,
                .AssemblyScrap = source.AssemblyScrap,
                .ComponentScrap = source.ComponentScrap,
                .LeadTimeOffset = source.LeadTimeOffset,
                .ItemCategory = source.ItemCategory,
                .IssueLocation = source.IssueLocation,
                .CalculationFlag = source.CalculationFlag,
                .BomItemType = source.BomItemType,
                .OperationalStep = source.OperationalStep,
                .MinimumQuantity = source.MinimumQuantity,
                .MaximumQuantity = source.MaximumQuantity,
                .Code = source.Code,
                .AlternativeGroup = source.AlternativeGroup,
                .AlternativePriority = source.AlternativePriority,
                .RelevencyToCosting = source.RelevencyToCosting,
                .BulkMaterial = source.BulkMaterial,
                .FixedQuantity = source.FixedQuantity,
                .Yield = source.Yield,
                .MakeUp = source.MakeUp,
                .ConversionQuantity = source.ConversionQuantity,
                .StringConversionFactor = source.StringConversionFactor,
                .ComponentSpSType = source.ComponentSpSType,
                .Location = source.Location,
                .InfoCardId = source.InfoCardId,
                .InfoCardNodeNumber = source.InfoCardNodeNumber,
                .InfoFieldId = source.InfoFieldId,
                .InfoFieldNodeNumber = source.InfoFieldNodeNumber,
                .Notes = source.Notes,
                .IsNewEntity = source.IsNewEntity,
                .ObjectType = source.ObjectType,
                .Attributes = source.Attributes
            }

        ' Returns the fresh instance; Attributes is shared with source if it holds a reference.
        Return _result
    End Function

    ''' <summary>
    ''' Writes the same 54 properties as the initializer above onto an existing target, after the
    ''' shared counter and null checks.
    ''' </summary>
    Public Shared Function Copy(source As BillOfMaterialItemFullDTO, target As BillOfMaterialItemFullDTO, ParamArray counter() As Integer) As BillOfMaterialItemFullDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.SP = source.SP
        target.MaterialValue = source.MaterialValue
        target.SP_Version = source.SP_Version
        target.Alternative = source.Alternative
        target.BomUsage = source.BomUsage
        target.ItemNumber = source.ItemNumber
        target.ComponentSp = source.ComponentSp
        target.ComponentMaterialValue = source.ComponentMaterialValue
        target.ComponentSpVersion = source.ComponentSpVersion
        target.ComponentLocation = source.ComponentLocation
        target.ComponentLocationShortDescription = source.ComponentLocationShortDescription
        target.ComponentDescription = source.ComponentDescription
        target.ComponentUniqueId = source.ComponentUniqueId
        target.Quantity = source.Quantity
        target.StringQuantity = source.StringQuantity
        target.StringConversionQuantity = source.StringConversionQuantity
        target.StringMinimumQuantity = source.StringMinimumQuantity
        target.StringMaximumQuantity = source.StringMaximumQuantity
        target.StringComponentScrap = source.StringComponentScrap
        target.Format = source.Format
        target.Unit = source.Unit
        target.EnableUnitEditing = source.EnableUnitEditing
        target.ConversionFactor = source.ConversionFactor
        target.ToUnit = source.ToUnit
        target.AssemblyScrap = source.AssemblyScrap
        target.ComponentScrap = source.ComponentScrap
        target.LeadTimeOffset = source.LeadTimeOffset
        target.ItemCategory = source.ItemCategory
        target.IssueLocation = source.IssueLocation
        target.CalculationFlag = source.CalculationFlag
        target.BomItemType = source.BomItemType
        target.OperationalStep = source.OperationalStep
        target.MinimumQuantity = source.MinimumQuantity
        target.MaximumQuantity = source.MaximumQuantity
        target.Code = source.Code
        target.AlternativeGroup = source.AlternativeGroup
        target.AlternativePriority = source.AlternativePriority
        target.RelevencyToCosting = source.RelevencyToCosting
        target.BulkMaterial = source.BulkMaterial
        target.FixedQuantity = source.FixedQuantity
        target.Yield = source.Yield
        target.MakeUp = source.MakeUp
        target.ConversionQuantity = source.ConversionQuantity
        target.StringConversionFactor = source.StringConversionFactor
        target.ComponentSpSType = source.ComponentSpSType
        target.Location = source.Location
        target.InfoCardId = source.InfoCardId
        target.InfoCardNodeNumber = source.InfoCardNodeNumber
        target.InfoFieldId = source.InfoFieldId
        target.InfoFieldNodeNumber = source.InfoFieldNodeNumber
        target.Notes = source.Notes
        target.IsNewEntity = source.IsNewEntity
        target.ObjectType = source.ObjectType
        ' The list ends at Attributes. Any other property on target, including anything set before
        ' the call, is left exactly as it was.
        target.Attributes = source.Attributes
        ' The same instance that came in as target is returned, so the caller's reference and the
        ' result are one object.
        Return target
    End Function

#End Region

#Region " BillOfMaterialItem "

    ''' <summary>
    ''' Builds a new item with only the 45 core properties, from SP through ComponentSpSType. This
    ''' is the shortest of the four item lists and the common prefix of all of them.
    ''' </summary>
    Public Shared Function Copy(source As BillOfMaterialItem) As BillOfMaterialItem
        If source Is Nothing Then Return Nothing
        ' No Location, info-card, note or attribute properties are set here, so those keep
        ' whatever the constructor gives them.
        Dim _result As New BillOfMaterialItem With {
                .SP = source.SP,
                .MaterialValue = source.MaterialValue,
                .SP_Version = source.SP_Version,
                .Alternative = source.Alternative,
                .BomUsage = source.BomUsage,
                .ItemNumber = source.ItemNumber,
                .ComponentSp = source.ComponentSp,
                .ComponentMaterialValue = source.ComponentMaterialValue,
                .ComponentSpVersion = source.ComponentSpVersion,
                .ComponentLocation = source.ComponentLocation,
                .ComponentLocationShortDescription = source.ComponentLocationShortDescription,
                .ComponentDescription = source.ComponentDescription,
                .ComponentUniqueId = source.ComponentUniqueId,
                .Quantity = source.Quantity,
                .StringQuantity = source.StringQuantity,
                .StringConversionQuantity = source.StringConversionQuantity,
                .StringMinimumQuantity = source.StringMinimumQuantity,
                .StringMaximumQuantity = source.StringMaximumQuantity,
                .StringComponentScrap = source.StringComponentScrap,
                .Format = source.Format,
                .Unit = source.Unit,
                .EnableUnitEditing = source.EnableUnitEditing,
                .ConversionFactor = source.ConversionFactor,
                .ToUnit = source.ToUnit,
                .AssemblyScrap = source.AssemblyScrap,
                .ComponentScrap = source.ComponentScrap,
                .LeadTimeOffset = source.LeadTimeOffset,
                .ItemCategory = source.ItemCategory,
                .IssueLocation = source.IssueLocation,
                .CalculationFlag = source.CalculationFlag,
                .BomItemType = source.BomItemType,
                .OperationalStep = source.OperationalStep,
                .MinimumQuantity = source.MinimumQuantity,
                .MaximumQuantity = source.MaximumQuantity,
                .Code = source.Code,
                .AlternativeGroup = source.AlternativeGroup,
                .AlternativePriority = source.AlternativePriority,
                .RelevencyToCosting = source.RelevencyToCosting,
                .BulkMaterial = source.BulkMaterial,
                .FixedQuantity = source.FixedQuantity,
                .Yield = source.Yield,
                .MakeUp = source.MakeUp,
                .ConversionQuantity = source.ConversionQuantity,
                .StringConversionFactor = source.StringConversionFactor,
                .ComponentSpSType = source.ComponentSpSType
            }

        ' Returns the new core item, or Nothing if source was Nothing, as checked above.
        Return _result
    End Function

    ''' <summary>
    ''' In-place core item copy. It assigns the same 45 properties in the same order as the
    ''' initializer above, after counter handling and the check for a Nothing source or target.
    ''' </summary>
    Public Shared Function Copy(source As BillOfMaterialItem, target As BillOfMaterialItem, ParamArray counter() As Integer) As BillOfMaterialItem
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        ' Placed after ShouldBreak, like the other target overloads. Reordering these two checks
        ' would change which Nothing result a caller gets for a Nothing argument while the counter
        ' is active.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.SP = source.SP
        target.MaterialValue = source.MaterialValue
        target.SP_Version = source.SP_Version
        target.Alternative = source.Alternative
        target.BomUsage = source.BomUsage
        target.ItemNumber = source.ItemNumber
        target.ComponentSp = source.ComponentSp
        target.ComponentMaterialValue = source.ComponentMaterialValue
        target.ComponentSpVersion = source.ComponentSpVersion
        target.ComponentLocation = source.ComponentLocation
        target.ComponentLocationShortDescription = source.ComponentLocationShortDescription
        target.ComponentDescription = source.ComponentDescription
        target.ComponentUniqueId = source.ComponentUniqueId
        target.Quantity = source.Quantity
        target.StringQuantity = source.StringQuantity
        target.StringConversionQuantity = source.StringConversionQuantity
        target.StringMinimumQuantity = source.StringMinimumQuantity
        target.StringMaximumQuantity = source.StringMaximumQuantity
        target.StringComponentScrap = source.StringComponentScrap
        target.Format = source.Format
        target.Unit = source.Unit
        target.EnableUnitEditing = source.EnableUnitEditing
        target.ConversionFactor = source.ConversionFactor
        target.ToUnit = source.ToUnit
        target.AssemblyScrap = source.AssemblyScrap
        target.ComponentScrap = source.ComponentScrap
        target.LeadTimeOffset = source.LeadTimeOffset
        target.ItemCategory = source.ItemCategory
        target.IssueLocation = source.IssueLocation
        target.CalculationFlag = source.CalculationFlag
        target.BomItemType = source.BomItemType
        target.OperationalStep = source.OperationalStep
        target.MinimumQuantity = source.MinimumQuantity
        target.MaximumQuantity = source.MaximumQuantity
        target.Code = source.Code
        target.AlternativeGroup = source.AlternativeGroup
        target.AlternativePriority = source.AlternativePriority
        target.RelevencyToCosting = source.RelevencyToCosting
        target.BulkMaterial = source.BulkMaterial
        target.FixedQuantity = source.FixedQuantity
        target.Yield = source.Yield
        target.MakeUp = source.MakeUp
        target.ConversionQuantity = source.ConversionQuantity
        target.StringConversionFactor = source.StringConversionFactor
        ' ComponentSpSType is the last property the four item overloads share. Each wider overload
        ' appends its extra properties after this point.
        target.ComponentSpSType = source.ComponentSpSType
        ' Returns the caller's target instance, updated in place.
        Return target
    End Function

#End Region

#Region " BillOfMaterialItemHeaderDTO "

    ''' <summary>
    ''' Builds a new header item with the 45 core properties plus Location, InfoCardId,
    ''' InfoCardNodeNumber, InfoFieldId, InfoFieldNodeNumber, Notes, IsNewEntity and ObjectType, 53
    ''' in all. It stops before Attributes.
    ''' </summary>
    Public Shared Function Copy(source As BillOfMaterialItemHeaderDTO) As BillOfMaterialItemHeaderDTO
        If source Is Nothing Then Return Nothing
        ' IsNewEntity is copied as is. A copy of an existing entity therefore reports the same
        ' value as its source, and the caller must reset it if the copy should be treated
        ' differently.
        Dim _result As New BillOfMaterialItemHeaderDTO With {
                .SP = source.SP,
                .MaterialValue = source.MaterialValue,
                .SP_Version = source.SP_Version,
                .Alternative = source.Alternative,
                .BomUsage = source.BomUsage,
                .ItemNumber = source.ItemNumber,
                .ComponentSp = source.ComponentSp,
                .ComponentMaterialValue = source.ComponentMaterialValue,
                .ComponentSpVersion = source.ComponentSpVersion,
                .ComponentLocation = source.ComponentLocation,
                .ComponentLocationShortDescription = source.ComponentLocationShortDescription,
                .ComponentDescription = source.ComponentDescription,
                .ComponentUniqueId = source.ComponentUniqueId,
                .Quantity = source.Quantity,
                .StringQuantity = source.StringQuantity,
                .StringConversionQuantity = source.StringConversionQuantity,
                .StringMinimumQuantity = source.StringMinimumQuantity,
                .StringMaximumQuantity = source.StringMaximumQuantity,
                .StringComponentScrap = source.StringComponentScrap,
                .Format = source.Format,
                .Unit = source.Unit,
                .EnableUnitEditing = source.EnableUnitEditing,
                .ConversionFactor = source.ConversionFactor,
                .ToUnit = source.ToUnit,
                .AssemblyScrap = source.AssemblyScrap,
                .ComponentScrap = source.ComponentScrap,
                .LeadTimeOffset = source.LeadTimeOffset,
                .ItemCategory = source.ItemCategory,
                .IssueLocation = source.IssueLocation,
                .CalculationFlag = source.CalculationFlag,
                .BomItemType = source.BomItemType,
                .OperationalStep = source.OperationalStep,
                .MinimumQuantity = source.MinimumQuantity,
                .MaximumQuantity = source.MaximumQuantity,
                .Code = source.Code,
                .AlternativeGroup = source.AlternativeGroup,
                .AlternativePriority = source.AlternativePriority,
                .RelevencyToCosting = source.RelevencyToCosting,
                .BulkMaterial = source.BulkMaterial,
                .FixedQuantity = source.FixedQuantity,
                .Yield = source.Yield,
                .MakeUp = source.MakeUp,
                .ConversionQuantity = source.ConversionQuantity,
                .StringConversionFactor = source.StringConversionFactor,
                .ComponentSpSType = source.ComponentSpSType,
                .Location = source.Location,
                .InfoCardId = source.InfoCardId,
                .InfoCardNodeNumber = source.InfoCardNodeNumber,
                .InfoFieldId = source.InfoFieldId,
                .InfoFieldNodeNumber = source.InfoFieldNodeNumber,
                .Notes = source.Notes,
                .IsNewEntity = source.IsNewEntity,
                .ObjectType = source.ObjectType
            }

        ' Returns the new header item; no counter is involved on this path.
        Return _result
    End Function

    ''' <summary>
    ''' Writes the 53 header properties onto an existing target after the shared counter and null
    ''' checks, then returns that target.
    ''' </summary>
    Public Shared Function Copy(source As BillOfMaterialItemHeaderDTO, target As BillOfMaterialItemHeaderDTO, ParamArray counter() As Integer) As BillOfMaterialItemHeaderDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.SP = source.SP
        target.MaterialValue = source.MaterialValue
        target.SP_Version = source.SP_Version
        target.Alternative = source.Alternative
        target.BomUsage = source.BomUsage
        target.ItemNumber = source.ItemNumber
        target.ComponentSp = source.ComponentSp
        target.ComponentMaterialValue = source.ComponentMaterialValue
        target.ComponentSpVersion = source.ComponentSpVersion
        target.ComponentLocation = source.ComponentLocation
        target.ComponentLocationShortDescription = source.ComponentLocationShortDescription
        target.ComponentDescription = source.ComponentDescription
        target.ComponentUniqueId = source.ComponentUniqueId
        target.Quantity = source.Quantity
        target.StringQuantity = source.StringQuantity
        target.StringConversionQuantity = source.StringConversionQuantity
        target.StringMinimumQuantity = source.StringMinimumQuantity
        target.StringMaximumQuantity = source.StringMaximumQuantity
        target.StringComponentScrap = source.StringComponentScrap
        target.Format = source.Format
        target.Unit = source.Unit
        target.EnableUnitEditing = source.EnableUnitEditing
        target.ConversionFactor = source.ConversionFactor
        target.ToUnit = source.ToUnit
        target.AssemblyScrap = source.AssemblyScrap
        target.ComponentScrap = source.ComponentScrap
        target.LeadTimeOffset = source.LeadTimeOffset
        target.ItemCategory = source.ItemCategory
        target.IssueLocation = source.IssueLocation
        target.CalculationFlag = source.CalculationFlag
        target.BomItemType = source.BomItemType
        target.OperationalStep = source.OperationalStep
        target.MinimumQuantity = source.MinimumQuantity
        target.MaximumQuantity = source.MaximumQuantity
        target.Code = source.Code
        target.AlternativeGroup = source.AlternativeGroup
        target.AlternativePriority = source.AlternativePriority
        target.RelevencyToCosting = source.RelevencyToCosting
        target.BulkMaterial = source.BulkMaterial
        target.FixedQuantity = source.FixedQuantity
        target.Yield = source.Yield
        target.MakeUp = source.MakeUp
        target.ConversionQuantity = source.ConversionQuantity
        target.StringConversionFactor = source.StringConversionFactor
        target.ComponentSpSType = source.ComponentSpSType
        target.Location = source.Location
        target.InfoCardId = source.InfoCardId
        target.InfoCardNodeNumber = source.InfoCardNodeNumber
        target.InfoFieldId = source.InfoFieldId
        target.InfoFieldNodeNumber = source.InfoFieldNodeNumber
        target.Notes = source.Notes
        target.IsNewEntity = source.IsNewEntity
        ' ObjectType is the last header property assigned. Attributes and anything beyond it on
        ' target stay untouched.
        target.ObjectType = source.ObjectType
        ' Nothing is returned only through the early exits; reaching this line always yields the
        ' non-Nothing target.
        Return target
    End Function

#End Region

#Region " StatusTransitionDTO "
    ''' <summary>
    ''' Builds a new status transition carrying its lifecycle identity and version, both ends of the
    ''' transition, the display values of the destination status, and the transition's flags. A
    ''' Nothing source gives Nothing.
    ''' </summary>
    Public Shared Function Copy(source As StatusTransitionDTO) As StatusTransitionDTO
        If source Is Nothing Then Return Nothing
        ' Actions and Authorizations are assigned, not copied element by element. If they hold
        ' collections, editing the list on the new transition also edits the source's list.
        Dim _result As New StatusTransitionDTO With {
                .LifeCycleID = source.LifeCycleID,
                .LifeCycleVersion = source.LifeCycleVersion,
                .LifeCycleDescription = source.LifeCycleDescription,
                .StatusFrom = source.StatusFrom,
                .StatusTo = source.StatusTo,
                .StatusToName = source.StatusToName,
                .StatusToColor = source.StatusToColor,
                .StatusToSsStyle1 = source.StatusToSsStyle1,
                .StatusToSsStyle2 = source.StatusToSsStyle2,
                .StatusToClass = source.StatusToClass,
                .TransitionNumber = source.TransitionNumber,
                .Condition = source.Condition,
                .Actions = source.Actions,
                .Authorizations = source.Authorizations,
                .StatusFromName = source.StatusFromName,
                .SignRequired = source.SignRequired,
                .SignOffRequired = source.SignOffRequired,
                .Approve = source.Approve,
                .Reject = source.Reject,
                .NotifRequired = source.NotifRequired,
                .CommentRequired = source.CommentRequired,
                .TransitionOnlyManual = source.TransitionOnlyManual,
                .StopFurtherEval = source.StopFurtherEval
            }

        ' Returns the new transition; flags such as SignRequired and StopFurtherEval carry the
        ' source's values unchanged.
        Return _result
    End Function
    ''' <summary>
    ''' Copies the same 23 transition properties onto an existing target after the counter and null
    ''' checks. It returns that target, or Nothing if ShouldBreak stops the call or either argument
    ''' is Nothing.
    ''' </summary>
    Public Shared Function Copy(source As StatusTransitionDTO, target As StatusTransitionDTO, ParamArray counter() As Integer) As StatusTransitionDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.LifeCycleID = source.LifeCycleID
        target.LifeCycleVersion = source.LifeCycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.StatusFrom = source.StatusFrom
        target.StatusTo = source.StatusTo
        target.StatusToName = source.StatusToName
        target.StatusToColor = source.StatusToColor
        target.StatusToSsStyle1 = source.StatusToSsStyle1
        target.StatusToSsStyle2 = source.StatusToSsStyle2
        target.StatusToClass = source.StatusToClass
        target.TransitionNumber = source.TransitionNumber
        target.Condition = source.Condition
        ' Actions and Authorizations become shared with source here, so a caller that needs
        ' separate lists must copy their elements itself.
        target.Actions = source.Actions
        target.Authorizations = source.Authorizations
        target.StatusFromName = source.StatusFromName
        target.SignRequired = source.SignRequired
        target.SignOffRequired = source.SignOffRequired
        target.Approve = source.Approve
        target.Reject = source.Reject
        target.NotifRequired = source.NotifRequired
        target.CommentRequired = source.CommentRequired
        target.TransitionOnlyManual = source.TransitionOnlyManual
        target.StopFurtherEval = source.StopFurtherEval
        ' The returned object is the caller's own target, updated in place.
        Return target
    End Function

#End Region

#Region " TransitionActionDTO "

    ''' <summary>
    ''' Builds a new transition action from its Sequence and Action values, or returns Nothing for a
    ''' Nothing source.
    ''' </summary>
    Public Shared Function Copy(source As TransitionActionDTO) As TransitionActionDTO
        If source Is Nothing Then Return Nothing
        ' Any property other than these two keeps its constructor default on the new instance.
        Dim _result As New TransitionActionDTO With {
                .Sequence = source.Sequence,
                .Action = source.Action
            }

        Return _result
    End Function

    ''' <summary>
    ''' In-place action copy: counter handling first, then a Nothing check on both arguments, then
    ''' two assignments onto target.
    ''' </summary>
    Public Shared Function Copy(source As TransitionActionDTO, target As TransitionActionDTO, ParamArray counter() As Integer) As TransitionActionDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.Sequence = source.Sequence
        target.Action = source.Action
        ' Returns target itself, so a later change to the returned object is a change to the
        ' caller's instance.
        Return target
    End Function

#End Region

#Region " TransitionAuthorizationDTO "
    ''' <summary>
    ''' Builds a new transition authorization carrying both transition ends, the transition number,
    ''' the authorization type and id, the condition, and the user and profile lists. A Nothing
    ''' source gives Nothing.
    ''' </summary>
    Public Shared Function Copy(source As TransitionAuthorizationDTO) As TransitionAuthorizationDTO
        If source Is Nothing Then Return Nothing
        ' Users and UserProfiles are assigned by reference, so if they hold collections the new
        ' authorization shares them with source. Changing membership on one then changes it on the
        ' other.
        Dim _result As New TransitionAuthorizationDTO With {
                .StatusFrom = source.StatusFrom,
                .StatusTo = source.StatusTo,
                .TransitionNumber = source.TransitionNumber,
                .AuthorizationType = source.AuthorizationType,
                .AuthorizationId = source.AuthorizationId,
                .Condition = source.Condition,
                .Users = source.Users,
                .UserProfiles = source.UserProfiles
            }

        ' Returns the new authorization; like the other single-argument overloads it never
        ' consults the counter helpers.
        Return _result
    End Function

#End Region

End Class
