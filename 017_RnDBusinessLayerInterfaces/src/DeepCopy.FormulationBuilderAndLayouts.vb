' Builds field-by-field copies of the formulation-builder, layout, attribute, workbench and
' request-template DTOs as overloads of the shared Copy function, chosen by the argument's static
' type. Most DTO types get a pair of overloads. The one-argument form returns a new instance
' filled from the source. The form that takes an existing target overwrites that target's
' properties and returns it. The in-place form first passes its ParamArray counter through
' HandleCounter and returns Nothing when ShouldBreak says so, and only then checks for null
' arguments. Apart from two workbench properties, every property value is assigned as it stands,
' without a nested Copy call.
Imports RnD.BusinessLayer.Interfaces.FWB.Model

Partial Public Class DeepCopy
#Region "FormulationRolledupComponentDTO"
    ''' <summary>
    ''' Overwrites seventeen properties of the caller-supplied target from the source and returns
    ''' that same target object. The caller must create the target before calling.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationRolledupComponentDTO, ByVal target As FormulationRolledupComponentDTO, ParamArray counter As Integer()) As FormulationRolledupComponentDTO

        ' A call written as Copy(a, b) with no counter argument hands the ParamArray a zero-length
        ' array, not Nothing. HandleCounter's return value replaces the parameter, so the later
        ' ShouldBreak call sees whatever HandleCounter produced.
        counter = HandleCounter(counter)
        ' The break check comes before the null check. A call that ShouldBreak stops returns
        ' Nothing even when both arguments are valid, and the target is left exactly as it was.
        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        ' If either argument is Nothing, the method returns Nothing instead of throwing. For
        ' example, Copy(src, Nothing) returns Nothing and changes no object. Callers cannot tell
        ' this result apart from a stopped call by the return value alone.
        If (source Is Nothing OrElse target Is Nothing) Then
            Return Nothing
        Else

            'Handle the trivial properties of the object
            target.ID = source.ID
            target.ObjectVersion = source.ObjectVersion
            target.ShortDescription = source.ShortDescription
            target.Description = source.Description
            target.Identifier = source.Identifier
            target.ParentIdentifier = source.ParentIdentifier
            target.Sequence = source.Sequence
            target.Format = source.Format
            target.Declared = source.Declared
            target.LogHistory = source.LogHistory
            target.InfoCard = source.InfoCard
            target.InfoCardNode = source.InfoCardNode
            target.InfoFieldNode = source.InfoFieldNode
            target.AddedByUser = source.AddedByUser
            ' RolledupQuantity and StringRolledupQuantity are assigned separately. Neither is
            ' recomputed from the other, so the target keeps whatever pairing the source had.
            target.RolledupQuantity = source.RolledupQuantity
            target.StringRolledupQuantity = source.StringRolledupQuantity
            target.AllowModify = source.AllowModify

            ' Returning the reference that was passed in lets a caller write x = Copy(src, New
            ' FormulationRolledupComponentDTO()) as a single expression.
            Return target
        End If
    End Function
#End Region
#Region "FormulationBuilder"
    ''' <summary>
    ''' Builds a new FormulationBuilderDTO from the source. A Nothing source gives Nothing, so
    ''' callers can pass optional values through without their own guard.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationBuilderDTO) As FormulationBuilderDTO

        If (source Is Nothing) Then
            Return Nothing
        Else
            ' Formulations and Materials are assigned straight from the source. No Copy overload
            ' is applied to them here, unlike the two workbench properties further down.
            Dim target As New FormulationBuilderDTO With {
                .Id = source.Id,
                .Formulations = source.Formulations,
                .Materials = source.Materials,
                .Description = source.Description,
                .ShortDescription = source.ShortDescription,
                .CreatedOn = source.CreatedOn
            }
            Return target
        End If
    End Function

    ''' <summary>
    ''' In-place counterpart of the one-argument builder copy. It writes the same six properties
    ''' onto an existing target and then returns that target. Other properties of the target are not
    ''' touched by this method.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationBuilderDTO, ByVal target As FormulationBuilderDTO, ParamArray counter As Integer()) As FormulationBuilderDTO

        ' The counter is normalized before any other work, so a call with a Nothing source still
        ' goes through HandleCounter.
        counter = HandleCounter(counter)
        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        ' The null check runs after the counter step. A Nothing target is not created on the
        ' caller's behalf; the method just returns Nothing.
        If (source Is Nothing OrElse target Is Nothing) Then
            Return Nothing
        Else

            'Handle the trivial properties of the object
            target.Id = source.Id
            target.Formulations = source.Formulations
            target.Materials = source.Materials
            target.Description = source.Description
            target.ShortDescription = source.ShortDescription
            target.CreatedOn = source.CreatedOn

            Return target
        End If
    End Function

    ''' <summary>
    ''' Copies eleven quantity, price and identifier values into a fresh instance. The same eleven
    ''' names open the column and row-cell copies below, so a property added to all three types must
    ''' be added to each of their overloads.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationBuilderQuantitiesAndIdentifiers) As FormulationBuilderQuantitiesAndIdentifiers

        If (source Is Nothing) Then
            Return Nothing
        Else
            ' Derived values such as RescaledQuantity, RolledupPrice and ResolvedPrice are copied
            ' as stored rather than recalculated from Quantity, Price and Discount. The copy
            ' therefore matches the source even if those inputs changed after the totals were
            ' computed.
            Dim target As New FormulationBuilderQuantitiesAndIdentifiers With {
                .MaterialUniqueId = source.MaterialUniqueId,
                .ParentUniqueId = source.ParentUniqueId,
                .Quantity = source.Quantity,
                .RescaledQuantity = source.RescaledQuantity,
                .RelativeQuantity = source.RelativeQuantity,
                .RolledupQuantity = source.RolledupQuantity,
                .Price = source.Price,
                .Discount = source.Discount,
                .ContributedPrice = source.ContributedPrice,
                .RolledupPrice = source.RolledupPrice,
                .ResolvedPrice = source.ResolvedPrice
            }
            Return target
        End If
    End Function

    ''' <summary>
    ''' Writes the eleven quantity and price values onto an existing target. MaterialUniqueId and
    ''' ParentUniqueId are overwritten too, so after the call the target carries the source's
    ''' identifiers rather than its own.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationBuilderQuantitiesAndIdentifiers, ByVal target As FormulationBuilderQuantitiesAndIdentifiers, ParamArray counter As Integer()) As FormulationBuilderQuantitiesAndIdentifiers

        counter = HandleCounter(counter)
        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If (source Is Nothing OrElse target Is Nothing) Then
            Return Nothing
        Else

            'Handle the trivial properties of the object
            target.MaterialUniqueId = source.MaterialUniqueId
            target.ParentUniqueId = source.ParentUniqueId
            target.Quantity = source.Quantity
            target.RescaledQuantity = source.RescaledQuantity
            target.RelativeQuantity = source.RelativeQuantity
            target.RolledupQuantity = source.RolledupQuantity
            target.Price = source.Price
            target.Discount = source.Discount
            target.ContributedPrice = source.ContributedPrice
            target.RolledupPrice = source.RolledupPrice
            target.ResolvedPrice = source.ResolvedPrice

            Return target
        End If
    End Function

    ''' <summary>
    ''' The column copy assigns the eleven values of the quantities-and-identifiers copy, then five
    ''' column fields: SheetId, Id, Order, ShortDescription and RQ. That makes sixteen assignments
    ''' in total.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationBuilderColumnDTO) As FormulationBuilderColumnDTO

        If (source Is Nothing) Then
            Return Nothing
        Else
            Dim target As New FormulationBuilderColumnDTO With {
                .MaterialUniqueId = source.MaterialUniqueId,
                .ParentUniqueId = source.ParentUniqueId,
                .Quantity = source.Quantity,
                .RescaledQuantity = source.RescaledQuantity,
                .RelativeQuantity = source.RelativeQuantity,
                .RolledupQuantity = source.RolledupQuantity,
                .Price = source.Price,
                .Discount = source.Discount,
                .ContributedPrice = source.ContributedPrice,
                .RolledupPrice = source.RolledupPrice,
                .ResolvedPrice = source.ResolvedPrice,
                .SheetId = source.SheetId,
                .Id = source.Id,
                .Order = source.Order,
                .ShortDescription = source.ShortDescription,
                .RQ = source.RQ
            }
            Return target
        End If
    End Function

    ''' <summary>
    ''' Keep this property list in step with the one-argument column copy above. Both must assign
    ''' the same sixteen members for a copy made either way to come out the same.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationBuilderColumnDTO, ByVal target As FormulationBuilderColumnDTO, ParamArray counter As Integer()) As FormulationBuilderColumnDTO

        counter = HandleCounter(counter)
        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If (source Is Nothing OrElse target Is Nothing) Then
            Return Nothing
        Else

            'Handle the trivial properties of the object
            target.MaterialUniqueId = source.MaterialUniqueId
            target.ParentUniqueId = source.ParentUniqueId
            target.Quantity = source.Quantity
            target.RescaledQuantity = source.RescaledQuantity
            target.RelativeQuantity = source.RelativeQuantity
            target.RolledupQuantity = source.RolledupQuantity
            target.Price = source.Price
            target.Discount = source.Discount
            target.ContributedPrice = source.ContributedPrice
            target.RolledupPrice = source.RolledupPrice
            target.ResolvedPrice = source.ResolvedPrice
            ' Column-specific fields start here. Id and Order are copied verbatim, so two columns
            ' built from one source end up with equal Id and Order values.
            target.SheetId = source.SheetId
            target.Id = source.Id
            target.Order = source.Order
            target.ShortDescription = source.ShortDescription
            target.RQ = source.RQ

            Return target
        End If
    End Function

    ''' <summary>
    ''' The row-cell copy assigns the eleven shared values plus FormulationId and Comment, thirteen
    ''' members in all.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationBuilderRowCellDTO) As FormulationBuilderRowCellDTO

        If (source Is Nothing) Then
            Return Nothing
        Else
            Dim target As New FormulationBuilderRowCellDTO With {
                .MaterialUniqueId = source.MaterialUniqueId,
                .ParentUniqueId = source.ParentUniqueId,
                .Quantity = source.Quantity,
                .RescaledQuantity = source.RescaledQuantity,
                .RelativeQuantity = source.RelativeQuantity,
                .RolledupQuantity = source.RolledupQuantity,
                .Price = source.Price,
                .Discount = source.Discount,
                .ContributedPrice = source.ContributedPrice,
                .RolledupPrice = source.RolledupPrice,
                .ResolvedPrice = source.ResolvedPrice,
                .FormulationId = source.FormulationId,
                .Comment = source.Comment
            }
            Return target
        End If
    End Function

    ''' <summary>
    ''' Overwrites an existing cell, including its FormulationId. A target cell reused from another
    ''' formulation ends up with the source's formulation id.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationBuilderRowCellDTO, ByVal target As FormulationBuilderRowCellDTO, ParamArray counter As Integer()) As FormulationBuilderRowCellDTO

        counter = HandleCounter(counter)
        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If (source Is Nothing OrElse target Is Nothing) Then
            Return Nothing
        Else

            'Handle the trivial properties of the object
            target.MaterialUniqueId = source.MaterialUniqueId
            target.ParentUniqueId = source.ParentUniqueId
            target.Quantity = source.Quantity
            target.RescaledQuantity = source.RescaledQuantity
            target.RelativeQuantity = source.RelativeQuantity
            target.RolledupQuantity = source.RolledupQuantity
            target.Price = source.Price
            target.Discount = source.Discount
            target.ContributedPrice = source.ContributedPrice
            target.RolledupPrice = source.RolledupPrice
            target.ResolvedPrice = source.ResolvedPrice
            target.FormulationId = source.FormulationId
            target.Comment = source.Comment

            Return target
        End If
    End Function

    ''' <summary>
    ''' The row copy assigns twelve members. Cells, Prices and Attributes are assigned directly; the
    ''' row-cell Copy overload above is not applied to the entries of Cells.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationBuilderRowDTO) As FormulationBuilderRowDTO

        If (source Is Nothing) Then
            Return Nothing
        Else
            ' parentId, id and hasChildren are lower-case property names on this type and are used
            ' as they stand. Level and Order are copied unchanged from the source.
            Dim target As New FormulationBuilderRowDTO With {.Cells = source.Cells,
                .Prices = source.Prices,
                .Attributes = source.Attributes,
                .MaterialValue = source.MaterialValue,
                .Description = source.Description,
                .SP = source.SP,
                .SP_Version = source.SP_Version,
                .parentId = source.parentId,
                .id = source.id,
                .hasChildren = source.hasChildren,
                .Level = source.Level,
                .Order = source.Order
             }
            Return target
        End If
    End Function

    ''' <summary>
    ''' Two-argument row copy. It writes the same twelve members as the one-argument form, in the
    ''' same order, after the counter and null checks.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationBuilderRowDTO, ByVal target As FormulationBuilderRowDTO, ParamArray counter As Integer()) As FormulationBuilderRowDTO

        counter = HandleCounter(counter)
        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If (source Is Nothing OrElse target Is Nothing) Then
            Return Nothing
        Else

            'Handle the trivial properties of the object
            target.Cells = source.Cells
            target.Prices = source.Prices
            target.Attributes = source.Attributes
            target.MaterialValue = source.MaterialValue
            target.Description = source.Description
            target.SP = source.SP
            target.SP_Version = source.SP_Version
            target.parentId = source.parentId
            target.id = source.id
            ' hasChildren is taken from the source as it is; it is not worked out again here from
            ' any other member.
            target.hasChildren = source.hasChildren
            target.Level = source.Level
            target.Order = source.Order

            Return target
        End If
    End Function
#End Region
#Region "FormulationLayoutDTO"
    ''' <summary>
    ''' The layout copy assigns six members. FormulationGridLayoutDetails and
    ''' DefaultCalculationFormulas are assigned as they stand, like the four header values.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationLayoutDTO) As FormulationLayoutDTO

        If (source Is Nothing) Then
            Return Nothing
        Else
            Dim target As New FormulationLayoutDTO With {.Request = source.Request,
                .Layout = source.Layout,
                .LayoutVersion = source.LayoutVersion,
                .LayoutType = source.LayoutType,
                .FormulationGridLayoutDetails = source.FormulationGridLayoutDetails,
                .DefaultCalculationFormulas = source.DefaultCalculationFormulas
            }
            Return target
        End If
    End Function

    ''' <summary>
    ''' In-place layout copy. It runs the usual counter, break and null checks and then makes the
    ''' six assignments.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationLayoutDTO, ByVal target As FormulationLayoutDTO, ParamArray counter As Integer()) As FormulationLayoutDTO

        counter = HandleCounter(counter)
        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If (source Is Nothing OrElse target Is Nothing) Then
            Return Nothing
        Else

            'Handle the trivial properties of the object
            target.Request = source.Request
            target.Layout = source.Layout
            target.LayoutVersion = source.LayoutVersion
            target.LayoutType = source.LayoutType
            target.FormulationGridLayoutDetails = source.FormulationGridLayoutDetails
            target.DefaultCalculationFormulas = source.DefaultCalculationFormulas

            Return target
        End If
    End Function

    ''' <summary>
    ''' The header copy takes only Request, Layout, LayoutVersion and LayoutType, the first four
    ''' members the full layout copy also sets. Grid details and default formulas are not part of
    ''' this type's copy.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationLayoutHeaderDTO) As FormulationLayoutHeaderDTO

        If (source Is Nothing) Then
            Return Nothing
        Else
            Dim target As New FormulationLayoutHeaderDTO With {.Request = source.Request,
                .Layout = source.Layout,
                .LayoutVersion = source.LayoutVersion,
                .LayoutType = source.LayoutType
            }
            Return target
        End If
    End Function

    ''' <summary>
    ''' In-place header copy. It returns the target passed in, or Nothing when the counter stops the
    ''' call or either argument is missing.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationLayoutHeaderDTO, ByVal target As FormulationLayoutHeaderDTO, ParamArray counter As Integer()) As FormulationLayoutHeaderDTO

        counter = HandleCounter(counter)
        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If (source Is Nothing OrElse target Is Nothing) Then
            Return Nothing
        Else

            'Handle the trivial properties of the object
            target.Request = source.Request
            target.Layout = source.Layout
            target.LayoutVersion = source.LayoutVersion
            target.LayoutType = source.LayoutType

            Return target
        End If
    End Function

    ''' <summary>
    ''' The column-detail copy assigns 28 members. Request, Layout, LayoutVersion and Sequence are
    ''' copied along with the column and display settings, so a caller that wants the detail under
    ''' another layout must set those afterwards.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationLayoutDetailDTO) As FormulationLayoutDetailDTO

        If (source Is Nothing) Then
            Return Nothing
        Else
            Dim target As New FormulationLayoutDetailDTO With {.Request = source.Request,
                .Layout = source.Layout,
                .LayoutVersion = source.LayoutVersion,
                .Sequence = source.Sequence,
                .LayoutType = source.LayoutType,
                .ShortDescription = source.ShortDescription,
                .Aggregate = source.Aggregate,
                .ColumnID = source.ColumnID,
                .ColumnType = source.ColumnType,
                .ColumnIDDescription = source.ColumnIDDescription,
                .ColumnTypeDescription = source.ColumnTypeDescription,
                .ColumnLength = source.ColumnLength,
                .ColumnOrder = source.ColumnOrder,
                .ColumnAscending = source.ColumnAscending,
                .ColumnAlignmentHeader = source.ColumnAlignmentHeader,
                .ColumnAlignment = source.ColumnAlignment,
                .ColumnHidden = source.ColumnHidden,
                .ColumnProtected = source.ColumnProtected,
                .ColumnFrozen = source.ColumnFrozen,
                .ColumnResizable = source.ColumnResizable,
                .ColumnFilterable = source.ColumnFilterable,
                .DisplayFormat = source.DisplayFormat,
                .DisplayStyle = source.DisplayStyle,
                .DisplayTitle = source.DisplayTitle,
                .DisplayType = source.DisplayType,
                .DisplayWidth = source.DisplayWidth,
                .LogHistory = source.LogHistory,
                .DefaultFormula = source.DefaultFormula
            }
            Return target
        End If
    End Function

    ''' <summary>
    ''' The in-place detail copy assigns the same 28 members, in the same order, as the one-argument
    ''' form. A member added to one list belongs in the other as well.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationLayoutDetailDTO, ByVal target As FormulationLayoutDetailDTO, ParamArray counter As Integer()) As FormulationLayoutDetailDTO

        counter = HandleCounter(counter)
        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If (source Is Nothing OrElse target Is Nothing) Then
            Return Nothing
        Else

            'Handle the trivial properties of the object
            target.Request = source.Request
            target.Layout = source.Layout
            target.LayoutVersion = source.LayoutVersion
            target.Sequence = source.Sequence
            target.LayoutType = source.LayoutType
            target.ShortDescription = source.ShortDescription
            target.Aggregate = source.Aggregate
            target.ColumnID = source.ColumnID
            target.ColumnType = source.ColumnType
            target.ColumnIDDescription = source.ColumnIDDescription
            target.ColumnTypeDescription = source.ColumnTypeDescription
            target.ColumnLength = source.ColumnLength
            target.ColumnOrder = source.ColumnOrder
            target.ColumnAscending = source.ColumnAscending
            target.ColumnAlignmentHeader = source.ColumnAlignmentHeader
            target.ColumnAlignment = source.ColumnAlignment
            target.ColumnHidden = source.ColumnHidden
            target.ColumnProtected = source.ColumnProtected
            target.ColumnFrozen = source.ColumnFrozen
            target.ColumnResizable = source.ColumnResizable
            target.ColumnFilterable = source.ColumnFilterable
            target.DisplayFormat = source.DisplayFormat
            target.DisplayStyle = source.DisplayStyle
            target.DisplayTitle = source.DisplayTitle
            target.DisplayType = source.DisplayType
            target.DisplayWidth = source.DisplayWidth
            target.LogHistory = source.LogHistory
            target.DefaultFormula = source.DefaultFormula

            Return target
        End If
    End Function
#End Region
#Region "FormulationAttributeDTO"
    ''' <summary>
    ''' The attribute copy assigns 13 members, including both Value and OriginalValue. Any
    ''' difference between those two values in the source is carried over to the copy.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationAttributeDTO) As FormulationAttributeDTO

        If (source Is Nothing) Then
            Return Nothing
        Else
            Dim target As New FormulationAttributeDTO With {.Request = source.Request,
                .MaterialUniqueID = source.MaterialUniqueID,
                .AttributeId = source.AttributeId,
                .AttributeVersion = source.AttributeVersion,
                .AttributeSequence = source.AttributeSequence,
                .Value = source.Value,
                .OriginalValue = source.OriginalValue,
                .Format = source.Format,
                .LogHistory = source.LogHistory,
                .Type = source.Type,
                .ValueListType = source.ValueListType,
                .ValueList = source.ValueList,
                .AllowsNewValues = source.AllowsNewValues
            }
            Return target
        End If
    End Function

    ''' <summary>
    ''' In-place attribute copy. ValueList is assigned directly from the source together with
    ''' ValueListType and AllowsNewValues.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationAttributeDTO, ByVal target As FormulationAttributeDTO, ParamArray counter As Integer()) As FormulationAttributeDTO

        counter = HandleCounter(counter)
        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If (source Is Nothing OrElse target Is Nothing) Then
            Return Nothing
        Else

            'Handle the trivial properties of the object
            target.Request = source.Request
            target.MaterialUniqueID = source.MaterialUniqueID
            target.AttributeId = source.AttributeId
            target.AttributeVersion = source.AttributeVersion
            target.AttributeSequence = source.AttributeSequence
            target.Value = source.Value
            target.OriginalValue = source.OriginalValue
            target.Format = source.Format
            target.LogHistory = source.LogHistory
            target.Type = source.Type
            target.ValueListType = source.ValueListType
            target.ValueList = source.ValueList
            target.AllowsNewValues = source.AllowsNewValues

            Return target
        End If
    End Function

    ''' <summary>
    ''' The header type is copied with exactly the same thirteen members as FormulationAttributeDTO,
    ''' listed in the same order.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationAttributeHeaderDTO) As FormulationAttributeHeaderDTO

        If (source Is Nothing) Then
            Return Nothing
        Else
            Dim target As New FormulationAttributeHeaderDTO With {.Request = source.Request,
                .MaterialUniqueID = source.MaterialUniqueID,
                .AttributeId = source.AttributeId,
                .AttributeVersion = source.AttributeVersion,
                .AttributeSequence = source.AttributeSequence,
                .Value = source.Value,
                .OriginalValue = source.OriginalValue,
                .Format = source.Format,
                .LogHistory = source.LogHistory,
                .Type = source.Type,
                .ValueListType = source.ValueListType,
                .ValueList = source.ValueList,
                .AllowsNewValues = source.AllowsNewValues
            }
            Return target
        End If
    End Function

    ''' <summary>
    ''' In-place form of the attribute header copy. When ShouldBreak reports true for the handled
    ''' counter, it returns Nothing before the null check runs.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationAttributeHeaderDTO, ByVal target As FormulationAttributeHeaderDTO, ParamArray counter As Integer()) As FormulationAttributeHeaderDTO

        counter = HandleCounter(counter)
        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If (source Is Nothing OrElse target Is Nothing) Then
            Return Nothing
        Else

            'Handle the trivial properties of the object
            target.Request = source.Request
            target.MaterialUniqueID = source.MaterialUniqueID
            target.AttributeId = source.AttributeId
            target.AttributeVersion = source.AttributeVersion
            target.AttributeSequence = source.AttributeSequence
            target.Value = source.Value
            target.OriginalValue = source.OriginalValue
            target.Format = source.Format
            target.LogHistory = source.LogHistory
            target.Type = source.Type
            target.ValueListType = source.ValueListType
            target.ValueList = source.ValueList
            target.AllowsNewValues = source.AllowsNewValues

            Return target
        End If
    End Function


#End Region


#Region "FormulaWorkbenchDTO"
    ''' <summary>
    ''' Workbench copy. FormulationMaterial and FormulationBomHeader go through the Copy overload
    ''' that matches each property's declared type. The layouts, favorites and component details are
    ''' assigned directly.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulaWorkbenchDTO) As FormulaWorkbenchDTO

        If (source Is Nothing) Then
            Return Nothing
        Else
            ' The two nested Copy calls take one-argument overloads, so no counter is passed along
            ' to them from here.
            Dim target As New FormulaWorkbenchDTO With {.RequestId = source.RequestId,
                .FormulationMaterial = Copy(source.FormulationMaterial),
                .FormulationGridLayouts = source.FormulationGridLayouts,
                .FormulationFavorites = source.FormulationFavorites,
                .FormulationComponentDetails = source.FormulationComponentDetails,
                .FormulationBomHeader = Copy(source.FormulationBomHeader)
            }
            Return target
        End If
    End Function

    ''' <summary>
    ''' The in-place workbench copy assigns all six members directly. This includes
    ''' FormulationMaterial and FormulationBomHeader, which the one-argument form sends through
    ''' Copy.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulaWorkbenchDTO, ByVal target As FormulaWorkbenchDTO, ParamArray counter As Integer()) As FormulaWorkbenchDTO

        counter = HandleCounter(counter)
        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If (source Is Nothing OrElse target Is Nothing) Then
            Return Nothing
        Else

            'Handle the trivial properties of the object
            target.RequestId = source.RequestId
            target.FormulationMaterial = source.FormulationMaterial
            target.FormulationGridLayouts = source.FormulationGridLayouts
            target.FormulationFavorites = source.FormulationFavorites
            target.FormulationComponentDetails = source.FormulationComponentDetails
            target.FormulationBomHeader = source.FormulationBomHeader

            Return target
        End If
    End Function
#End Region

#Region "RequestTemplateInfoProfileHeaderDTO"
    ''' <summary>
    ''' Request-template info-profile header copy with twenty-one members. LastScheduled, LastCount
    ''' and LastValue are carried over together with the frequency settings, so the copy starts from
    ''' the source's last recorded values rather than from reset ones.
    ''' </summary>
    Public Shared Function Copy(ByVal source As RequestTemplateInfoProfileHeaderDTO) As RequestTemplateInfoProfileHeaderDTO

        If (source Is Nothing) Then
            Return Nothing
        Else
            Dim target As New RequestTemplateInfoProfileHeaderDTO With {.RT = source.RT,
                .Version = source.Version,
                .IP = source.IP,
                .IP_Version = source.IP_Version,
                .Sequence = source.Sequence,
                .Position = source.Position,
                .IsProtected = source.IsProtected,
                .IsHidden = source.IsHidden,
                .FrequencyType = source.FrequencyType,
                .FrequencyValue = source.FrequencyValue,
                .FrequencyUnit = source.FrequencyUnit,
                .InvertFrequency = source.InvertFrequency,
                .LastScheduled = source.LastScheduled,
                .LastCount = source.LastCount,
                .LastValue = source.LastValue,
                .InheritAttributes = source.InheritAttributes,
                .Description = source.Description,
                .ShortDescription = source.ShortDescription,
                .UseCurrentVersion = source.UseCurrentVersion,
                .ImageLink = source.ImageLink,
                .DisplayTitle = source.DisplayTitle
            }
            Return target
        End If
    End Function

    ''' <summary>
    ''' In-place copy of the same 21 header members. Members of the target outside this list are
    ''' left as they were.
    ''' </summary>
    Public Shared Function Copy(ByVal source As RequestTemplateInfoProfileHeaderDTO, ByVal target As RequestTemplateInfoProfileHeaderDTO, ParamArray counter As Integer()) As RequestTemplateInfoProfileHeaderDTO

        counter = HandleCounter(counter)
        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If (source Is Nothing OrElse target Is Nothing) Then
            Return Nothing
        Else

            'Handle the trivial properties of the object
            target.RT = source.RT
            target.Version = source.Version
            target.IP = source.IP
            target.IP_Version = source.IP_Version
            target.Sequence = source.Sequence
            target.Position = source.Position
            target.IsProtected = source.IsProtected
            target.IsHidden = source.IsHidden
            target.FrequencyType = source.FrequencyType
            target.FrequencyValue = source.FrequencyValue
            target.FrequencyUnit = source.FrequencyUnit
            target.InvertFrequency = source.InvertFrequency
            target.LastScheduled = source.LastScheduled
            target.LastCount = source.LastCount
            target.LastValue = source.LastValue
            target.InheritAttributes = source.InheritAttributes
            target.Description = source.Description
            target.ShortDescription = source.ShortDescription
            target.UseCurrentVersion = source.UseCurrentVersion
            target.ImageLink = source.ImageLink
            target.DisplayTitle = source.DisplayTitle

            Return target
        End If
    End Function
#End Region

#Region "RequestTemplateInfoProfileFullDTO"
    ''' <summary>
    ''' The full profile copy assigns the 21 header members, then Attributes, Translations and
    ''' LocalizableProperties, 24 in all, each assigned directly.
    ''' </summary>
    Public Shared Function Copy(ByVal source As RequestTemplateInfoProfileFullDTO) As RequestTemplateInfoProfileFullDTO

        If (source Is Nothing) Then
            Return Nothing
        Else
            ' Keep the first 21 initializers in step with the header copy above, so both types
            ' copy their common members alike.
            Dim target As New RequestTemplateInfoProfileFullDTO With {.RT = source.RT,
                .Version = source.Version,
                .IP = source.IP,
                .IP_Version = source.IP_Version,
                .Sequence = source.Sequence,
                .Position = source.Position,
                .IsProtected = source.IsProtected,
                .IsHidden = source.IsHidden,
                .FrequencyType = source.FrequencyType,
                .FrequencyValue = source.FrequencyValue,
                .FrequencyUnit = source.FrequencyUnit,
                .InvertFrequency = source.InvertFrequency,
                .LastScheduled = source.LastScheduled,
                .LastCount = source.LastCount,
                .LastValue = source.LastValue,
                .InheritAttributes = source.InheritAttributes,
                .Description = source.Description,
                .ShortDescription = source.ShortDescription,
                .UseCurrentVersion = source.UseCurrentVersion,
                .ImageLink = source.ImageLink,
                .DisplayTitle = source.DisplayTitle,
                .Attributes = source.Attributes,
                .Translations = source.Translations,
                .LocalizableProperties = source.LocalizableProperties
            }
            Return target
        End If
    End Function

#End Region

End Class
