' Makes member-by-member copies of well, plate-type well, parameter-spec grid, component list and
' bill-of-material implosion records. Each record type has two Copy overloads that list the same
' properties in the same order: one builds a fresh object from the source, the other writes the
' source's values into a target supplied by the caller. Before anything is copied, the in-place
' overloads pass their counter through HandleCounter and ShouldBreak, which lets a caller cut a
' copy short. Each property is assigned directly from the source, and no overload calls another
' Copy for a nested value.
Imports RnD.BusinessLayer.Interfaces.Model

Partial Public Class DeepCopy

#Region "PropertyCompare: WellDTO"

    ''' <summary>
    ''' Builds a new WellDTO carrying the source's 15 listed properties. It is chosen when Copy gets
    ''' a single argument whose static type is WellDTO. A literal Nothing argument can match every
    ''' one-argument overload in this class, so callers pass a typed variable.
    ''' </summary>
    Public Shared Function Copy(ByVal source As WellDTO) As WellDTO

        ' A missing source gives a missing result rather than an empty WellDTO, so callers must
        ' check the returned value for Nothing.
        If (source Is Nothing) Then Return Nothing

        ' Starts from the default constructor, so any WellDTO property not listed below keeps
        ' whatever that constructor sets and not the source's value.
        Dim target As WellDTO = New WellDTO()

        ' Each value is handed straight to the target's setter, with no nested Copy call, so Cell,
        ' MethodNode, LogHistory and the other members receive exactly what the source getter
        ' returns.
        target.Description = source.Description
        target.Style = source.Style
        target.AssignableObject = source.AssignableObject
        target.LogHistory = source.LogHistory
        target.RowNumber = source.RowNumber
        target.ColumnNumber = source.ColumnNumber
        target.SampleId = source.SampleId
        target.SampleDescription = source.SampleDescription
        target.MethodId = source.MethodId
        target.MethodDescription = source.MethodDescription
        target.CellId = source.CellId
        target.Cell = source.Cell
        target.SampleType = source.SampleType
        target.Unit = source.Unit
        target.MethodNode = source.MethodNode

        Return target

    End Function

    ''' <summary>
    ''' Overwrites the listed WellDTO properties of an existing target and returns that same target
    ''' instance, which lets calls be chained. A caller that omits the counter gets an empty
    ''' ParamArray, not Nothing, because of how Visual Basic fills a ParamArray with no arguments.
    ''' </summary>
    Public Shared Function Copy(ByVal source As WellDTO, ByVal target As WellDTO, ParamArray counter() As Integer) As WellDTO

        ' The counter from HandleCounter replaces the parameter before ShouldBreak reads it, so
        ' the break test sees the adjusted array and not the raw one the caller passed.
        counter = HandleCounter(counter)
        ' The break test comes before the null checks, so the counter is handled even when source
        ' or target is missing, and a break leaves the target untouched.
        If (ShouldBreak(counter)) Then Return Nothing
        ' Nothing is returned in three cases: a break, a missing source or a missing target. The
        ' caller cannot tell these apart from the result alone, and in each case no property of
        ' the target has been written.
        If (source Is Nothing OrElse target Is Nothing) Then Return Nothing


        target.Description = source.Description
        target.Style = source.Style
        target.AssignableObject = source.AssignableObject
        target.LogHistory = source.LogHistory
        target.RowNumber = source.RowNumber
        target.ColumnNumber = source.ColumnNumber
        target.SampleId = source.SampleId
        target.SampleDescription = source.SampleDescription
        target.MethodId = source.MethodId
        target.MethodDescription = source.MethodDescription
        target.CellId = source.CellId
        target.Cell = source.Cell
        target.SampleType = source.SampleType
        target.Unit = source.Unit
        target.MethodNode = source.MethodNode

        ' The returned reference is the caller's own target. Any WellDTO property not assigned
        ' above keeps the value the target had before the call.
        Return target

    End Function

#End Region

#Region "PropertyCompare: PlateTypeWellDTO"

    ''' <summary>
    ''' Builds a new PlateTypeWellDTO from the source's 13 listed properties: plate type id and
    ''' version, grid position, well type, identification, method definition id, version and
    ''' sequence, sample type id and version, the fixed-position value and the assigned cells.
    ''' Nothing in, Nothing out.
    ''' </summary>
    Public Shared Function Copy(ByVal source As PlateTypeWellDTO) As PlateTypeWellDTO

        If (source Is Nothing) Then Return Nothing

        ' A fresh instance means later changes to the source's scalar properties do not reach this
        ' copy through these assignments.
        Dim target As PlateTypeWellDTO = New PlateTypeWellDTO()

        target.PlateTypeId = source.PlateTypeId
        target.PlateTypeVersion = source.PlateTypeVersion
        target.RowNumber = source.RowNumber
        target.ColumnNumber = source.ColumnNumber
        target.WellType = source.WellType
        target.Identification = source.Identification
        target.MethodDefinitionId = source.MethodDefinitionId
        target.MethodDefinitionVersion = source.MethodDefinitionVersion
        target.MethodSequence = source.MethodSequence
        target.SampleTypeId = source.SampleTypeId
        target.SampleTypeVersion = source.SampleTypeVersion
        target.FixedPosition = source.FixedPosition
        ' AssignedCells is set in one assignment, with no per-cell Copy(PlateTypeWellCellDTO)
        ' call, so the copy holds whatever the source getter returns for it.
        target.AssignedCells = source.AssignedCells

        Return target

    End Function

    ''' <summary>
    ''' Writes the same 13 properties into an existing PlateTypeWellDTO and returns it. It follows
    ''' the same order as the other in-place overloads: counter handling, then the break test, then
    ''' the null checks, then the assignments.
    ''' </summary>
    Public Shared Function Copy(ByVal source As PlateTypeWellDTO, ByVal target As PlateTypeWellDTO, ParamArray counter() As Integer) As PlateTypeWellDTO

        counter = HandleCounter(counter)
        If (ShouldBreak(counter)) Then Return Nothing
        ' When either side is Nothing, the counter has already been handled but no property is
        ' written.
        If (source Is Nothing OrElse target Is Nothing) Then Return Nothing


        target.PlateTypeId = source.PlateTypeId
        target.PlateTypeVersion = source.PlateTypeVersion
        target.RowNumber = source.RowNumber
        target.ColumnNumber = source.ColumnNumber
        target.WellType = source.WellType
        target.Identification = source.Identification
        target.MethodDefinitionId = source.MethodDefinitionId
        target.MethodDefinitionVersion = source.MethodDefinitionVersion
        target.MethodSequence = source.MethodSequence
        target.SampleTypeId = source.SampleTypeId
        target.SampleTypeVersion = source.SampleTypeVersion
        target.FixedPosition = source.FixedPosition
        target.AssignedCells = source.AssignedCells

        ' The result is the same object as target. Any property left out of the list above keeps
        ' its earlier value on the target.
        Return target

    End Function

#End Region

#Region "PropertyCompare: PlateTypeWellCellDTO"

    ''' <summary>
    ''' Copies the five identifying values of a plate-type well cell, which are the plate type id
    ''' and version, row and column, plus the cell, into a new PlateTypeWellCellDTO. A Nothing
    ''' source returns Nothing.
    ''' </summary>
    Public Shared Function Copy(ByVal source As PlateTypeWellCellDTO) As PlateTypeWellCellDTO

        If (source Is Nothing) Then Return Nothing

        Dim target As PlateTypeWellCellDTO = New PlateTypeWellCellDTO()

        target.PlateTypeId = source.PlateTypeId
        target.PlateTypeVersion = source.PlateTypeVersion
        target.RowNumber = source.RowNumber
        target.ColumnNumber = source.ColumnNumber
        target.Cell = source.Cell

        Return target

    End Function

    ''' <summary>
    ''' Fills an existing PlateTypeWellCellDTO with the same five values and returns that target. It
    ''' returns Nothing without writing anything when ShouldBreak reports a break or when either
    ''' argument is missing.
    ''' </summary>
    Public Shared Function Copy(ByVal source As PlateTypeWellCellDTO, ByVal target As PlateTypeWellCellDTO, ParamArray counter() As Integer) As PlateTypeWellCellDTO

        counter = HandleCounter(counter)
        If (ShouldBreak(counter)) Then Return Nothing
        If (source Is Nothing OrElse target Is Nothing) Then Return Nothing


        target.PlateTypeId = source.PlateTypeId
        target.PlateTypeVersion = source.PlateTypeVersion
        target.RowNumber = source.RowNumber
        target.ColumnNumber = source.ColumnNumber
        target.Cell = source.Cell

        ' Returning target rather than a new object lets a caller use the result in an expression
        ' while still holding its own reference to the updated instance.
        Return target

    End Function

#End Region

#Region "PropertyCompare: ParameterSpecSetGridDTO"

    ''' <summary>
    ''' Builds a new ParameterSpecSetGridDTO from 31 properties: the context, its five keys with
    ''' their descriptions and types, the id, the parameter profile, layout, parent, info card and
    ''' info field with their versions, and the node numbers. The three PPSG grid overloads below
    ''' begin with this same 31-property block.
    ''' </summary>
    Public Shared Function Copy(ByVal source As ParameterSpecSetGridDTO) As ParameterSpecSetGridDTO

        If (source Is Nothing) Then Return Nothing

        Dim target As ParameterSpecSetGridDTO = New ParameterSpecSetGridDTO()

        ' The context block comes first and is assigned in key order 1 to 5 for value, description
        ' and type. If a sixth key is ever added to the type, it must be added in all eight
        ' context-based overloads.
        target.CONTEXT = source.CONTEXT
        target.CONTEXT_KEY1 = source.CONTEXT_KEY1
        target.CONTEXT_KEY2 = source.CONTEXT_KEY2
        target.CONTEXT_KEY3 = source.CONTEXT_KEY3
        target.CONTEXT_KEY4 = source.CONTEXT_KEY4
        target.CONTEXT_KEY5 = source.CONTEXT_KEY5
        target.ContextDescription = source.ContextDescription
        target.ContextKey1Description = source.ContextKey1Description
        target.ContextKey2Description = source.ContextKey2Description
        target.ContextKey3Description = source.ContextKey3Description
        target.ContextKey4Description = source.ContextKey4Description
        target.ContextKey5Description = source.ContextKey5Description
        target.ContextKey1Type = source.ContextKey1Type
        target.ContextKey2Type = source.ContextKey2Type
        target.ContextKey3Type = source.ContextKey3Type
        target.ContextKey4Type = source.ContextKey4Type
        target.ContextKey5Type = source.ContextKey5Type
        target.ID = source.ID
        target.ParameterProfile = source.ParameterProfile
        target.ParameterProfileVersion = source.ParameterProfileVersion
        target.Layout = source.Layout
        target.LayoutVersion = source.LayoutVersion
        ' Parent travels with ParentVersion and ParentType as a trio. Copying only one of them
        ' would leave the copy pointing at a mismatched parent.
        target.Parent = source.Parent
        target.ParentVersion = source.ParentVersion
        target.ParentType = source.ParentType
        target.InfoCard = source.InfoCard
        target.InfoCardVersion = source.InfoCardVersion
        target.InfoCardNodeNumber = source.InfoCardNodeNumber
        target.InfoField = source.InfoField
        target.InfoFieldVersion = source.InfoFieldVersion
        target.InfoFieldNodeNumber = source.InfoFieldNodeNumber

        Return target

    End Function

    ''' <summary>
    ''' Writes the same 31 properties into an existing ParameterSpecSetGridDTO and returns it, or
    ''' returns Nothing when the counter check breaks or either argument is missing. Overloads are
    ''' picked by the static type of the arguments, so both must be declared as
    ''' ParameterSpecSetGridDTO for this one to run.
    ''' </summary>
    Public Shared Function Copy(ByVal source As ParameterSpecSetGridDTO, ByVal target As ParameterSpecSetGridDTO, ParamArray counter() As Integer) As ParameterSpecSetGridDTO

        counter = HandleCounter(counter)
        If (ShouldBreak(counter)) Then Return Nothing
        ' A break or a missing argument leaves the target exactly as it was, so a partly filled
        ' target never results from these early exits.
        If (source Is Nothing OrElse target Is Nothing) Then Return Nothing


        target.CONTEXT = source.CONTEXT
        target.CONTEXT_KEY1 = source.CONTEXT_KEY1
        target.CONTEXT_KEY2 = source.CONTEXT_KEY2
        target.CONTEXT_KEY3 = source.CONTEXT_KEY3
        target.CONTEXT_KEY4 = source.CONTEXT_KEY4
        target.CONTEXT_KEY5 = source.CONTEXT_KEY5
        target.ContextDescription = source.ContextDescription
        target.ContextKey1Description = source.ContextKey1Description
        target.ContextKey2Description = source.ContextKey2Description
        target.ContextKey3Description = source.ContextKey3Description
        target.ContextKey4Description = source.ContextKey4Description
        target.ContextKey5Description = source.ContextKey5Description
        target.ContextKey1Type = source.ContextKey1Type
        target.ContextKey2Type = source.ContextKey2Type
        target.ContextKey3Type = source.ContextKey3Type
        target.ContextKey4Type = source.ContextKey4Type
        target.ContextKey5Type = source.ContextKey5Type
        target.ID = source.ID
        target.ParameterProfile = source.ParameterProfile
        target.ParameterProfileVersion = source.ParameterProfileVersion
        target.Layout = source.Layout
        target.LayoutVersion = source.LayoutVersion
        target.Parent = source.Parent
        target.ParentVersion = source.ParentVersion
        target.ParentType = source.ParentType
        target.InfoCard = source.InfoCard
        target.InfoCardVersion = source.InfoCardVersion
        target.InfoCardNodeNumber = source.InfoCardNodeNumber
        target.InfoField = source.InfoField
        target.InfoFieldVersion = source.InfoFieldVersion
        target.InfoFieldNodeNumber = source.InfoFieldNodeNumber

        Return target

    End Function

#End Region

#Region "PropertyCompare: PPSGGridSpecificationDTO"

    ''' <summary>
    ''' Builds a new PPSGGridSpecificationDTO: the 31-property context block shared with
    ''' ParameterSpecSetGridDTO, plus SpecSet, LayoutDetails, Specification and
    ''' SpecificationVersion, for 35 assignments in all. A Nothing source gives Nothing.
    ''' </summary>
    Public Shared Function Copy(ByVal source As PPSGGridSpecificationDTO) As PPSGGridSpecificationDTO

        If (source Is Nothing) Then Return Nothing

        Dim target As PPSGGridSpecificationDTO = New PPSGGridSpecificationDTO()

        target.CONTEXT = source.CONTEXT
        target.CONTEXT_KEY1 = source.CONTEXT_KEY1
        target.CONTEXT_KEY2 = source.CONTEXT_KEY2
        target.CONTEXT_KEY3 = source.CONTEXT_KEY3
        target.CONTEXT_KEY4 = source.CONTEXT_KEY4
        target.CONTEXT_KEY5 = source.CONTEXT_KEY5
        target.ContextDescription = source.ContextDescription
        target.ContextKey1Description = source.ContextKey1Description
        target.ContextKey2Description = source.ContextKey2Description
        target.ContextKey3Description = source.ContextKey3Description
        target.ContextKey4Description = source.ContextKey4Description
        target.ContextKey5Description = source.ContextKey5Description
        target.ContextKey1Type = source.ContextKey1Type
        target.ContextKey2Type = source.ContextKey2Type
        target.ContextKey3Type = source.ContextKey3Type
        target.ContextKey4Type = source.ContextKey4Type
        target.ContextKey5Type = source.ContextKey5Type
        target.ID = source.ID
        target.ParameterProfile = source.ParameterProfile
        target.ParameterProfileVersion = source.ParameterProfileVersion
        target.Layout = source.Layout
        target.LayoutVersion = source.LayoutVersion
        target.Parent = source.Parent
        target.ParentVersion = source.ParentVersion
        target.ParentType = source.ParentType
        target.InfoCard = source.InfoCard
        target.InfoCardVersion = source.InfoCardVersion
        target.InfoCardNodeNumber = source.InfoCardNodeNumber
        target.InfoField = source.InfoField
        target.InfoFieldVersion = source.InfoFieldVersion
        target.InfoFieldNodeNumber = source.InfoFieldNodeNumber
        ' These four members are what set this type apart from the shared block. SpecSet and
        ' LayoutDetails also appear in the request and full grid copies, while Specification and
        ' its version appear only here.
        target.SpecSet = source.SpecSet
        target.LayoutDetails = source.LayoutDetails
        target.Specification = source.Specification
        target.SpecificationVersion = source.SpecificationVersion

        Return target

    End Function

    ''' <summary>
    ''' Overwrites the 35 listed properties of an existing PPSGGridSpecificationDTO and returns the
    ''' same target. The counter is handled first, and a break or a missing argument returns Nothing
    ''' with the target unchanged.
    ''' </summary>
    Public Shared Function Copy(ByVal source As PPSGGridSpecificationDTO, ByVal target As PPSGGridSpecificationDTO, ParamArray counter() As Integer) As PPSGGridSpecificationDTO

        counter = HandleCounter(counter)
        If (ShouldBreak(counter)) Then Return Nothing
        If (source Is Nothing OrElse target Is Nothing) Then Return Nothing


        target.CONTEXT = source.CONTEXT
        target.CONTEXT_KEY1 = source.CONTEXT_KEY1
        target.CONTEXT_KEY2 = source.CONTEXT_KEY2
        target.CONTEXT_KEY3 = source.CONTEXT_KEY3
        target.CONTEXT_KEY4 = source.CONTEXT_KEY4
        target.CONTEXT_KEY5 = source.CONTEXT_KEY5
        target.ContextDescription = source.ContextDescription
        target.ContextKey1Description = source.ContextKey1Description
        target.ContextKey2Description = source.ContextKey2Description
        target.ContextKey3Description = source.ContextKey3Description
        target.ContextKey4Description = source.ContextKey4Description
        target.ContextKey5Description = source.ContextKey5Description
        target.ContextKey1Type = source.ContextKey1Type
        target.ContextKey2Type = source.ContextKey2Type
        target.ContextKey3Type = source.ContextKey3Type
        target.ContextKey4Type = source.ContextKey4Type
        target.ContextKey5Type = source.ContextKey5Type
        target.ID = source.ID
        target.ParameterProfile = source.ParameterProfile
        target.ParameterProfileVersion = source.ParameterProfileVersion
        target.Layout = source.Layout
        target.LayoutVersion = source.LayoutVersion
        target.Parent = source.Parent
        target.ParentVersion = source.ParentVersion
        target.ParentType = source.ParentType
        target.InfoCard = source.InfoCard
        target.InfoCardVersion = source.InfoCardVersion
        target.InfoCardNodeNumber = source.InfoCardNodeNumber
        target.InfoField = source.InfoField
        target.InfoFieldVersion = source.InfoFieldVersion
        target.InfoFieldNodeNumber = source.InfoFieldNodeNumber
        ' SpecSet and LayoutDetails are assigned directly, with no nested Copy call, matching the
        ' allocating overload above so both overloads produce the same property values.
        target.SpecSet = source.SpecSet
        target.LayoutDetails = source.LayoutDetails
        target.Specification = source.Specification
        target.SpecificationVersion = source.SpecificationVersion

        Return target

    End Function

#End Region

#Region "PropertyCompare: PPSGGridRequestDTO"

    ''' <summary>
    ''' Builds a new PPSGGridRequestDTO from the shared 31-property context block plus SpecSet,
    ''' LayoutDetails and Request, which makes 34 assignments. A missing source returns Nothing
    ''' instead of an empty request grid.
    ''' </summary>
    Public Shared Function Copy(ByVal source As PPSGGridRequestDTO) As PPSGGridRequestDTO

        If (source Is Nothing) Then Return Nothing

        Dim target As PPSGGridRequestDTO = New PPSGGridRequestDTO()

        target.CONTEXT = source.CONTEXT
        target.CONTEXT_KEY1 = source.CONTEXT_KEY1
        target.CONTEXT_KEY2 = source.CONTEXT_KEY2
        target.CONTEXT_KEY3 = source.CONTEXT_KEY3
        target.CONTEXT_KEY4 = source.CONTEXT_KEY4
        target.CONTEXT_KEY5 = source.CONTEXT_KEY5
        target.ContextDescription = source.ContextDescription
        target.ContextKey1Description = source.ContextKey1Description
        target.ContextKey2Description = source.ContextKey2Description
        target.ContextKey3Description = source.ContextKey3Description
        target.ContextKey4Description = source.ContextKey4Description
        target.ContextKey5Description = source.ContextKey5Description
        target.ContextKey1Type = source.ContextKey1Type
        target.ContextKey2Type = source.ContextKey2Type
        target.ContextKey3Type = source.ContextKey3Type
        target.ContextKey4Type = source.ContextKey4Type
        target.ContextKey5Type = source.ContextKey5Type
        target.ID = source.ID
        target.ParameterProfile = source.ParameterProfile
        target.ParameterProfileVersion = source.ParameterProfileVersion
        target.Layout = source.Layout
        target.LayoutVersion = source.LayoutVersion
        target.Parent = source.Parent
        target.ParentVersion = source.ParentVersion
        target.ParentType = source.ParentType
        target.InfoCard = source.InfoCard
        target.InfoCardVersion = source.InfoCardVersion
        target.InfoCardNodeNumber = source.InfoCardNodeNumber
        target.InfoField = source.InfoField
        target.InfoFieldVersion = source.InfoFieldVersion
        target.InfoFieldNodeNumber = source.InfoFieldNodeNumber
        target.SpecSet = source.SpecSet
        target.LayoutDetails = source.LayoutDetails
        ' Request is the one member unique to this grid type. It is assigned in a single step, so
        ' the copy carries the same Request value the source getter returns.
        target.Request = source.Request

        Return target

    End Function

    ''' <summary>
    ''' Writes the 34 request-grid properties into an existing target and returns it. As in every
    ''' in-place overload here, HandleCounter runs before ShouldBreak, and both run before the null
    ''' checks.
    ''' </summary>
    Public Shared Function Copy(ByVal source As PPSGGridRequestDTO, ByVal target As PPSGGridRequestDTO, ParamArray counter() As Integer) As PPSGGridRequestDTO

        counter = HandleCounter(counter)
        If (ShouldBreak(counter)) Then Return Nothing
        ' Either argument being Nothing stops the copy after counter handling, and the caller sees
        ' Nothing just as for a break.
        If (source Is Nothing OrElse target Is Nothing) Then Return Nothing


        target.CONTEXT = source.CONTEXT
        target.CONTEXT_KEY1 = source.CONTEXT_KEY1
        target.CONTEXT_KEY2 = source.CONTEXT_KEY2
        target.CONTEXT_KEY3 = source.CONTEXT_KEY3
        target.CONTEXT_KEY4 = source.CONTEXT_KEY4
        target.CONTEXT_KEY5 = source.CONTEXT_KEY5
        target.ContextDescription = source.ContextDescription
        target.ContextKey1Description = source.ContextKey1Description
        target.ContextKey2Description = source.ContextKey2Description
        target.ContextKey3Description = source.ContextKey3Description
        target.ContextKey4Description = source.ContextKey4Description
        target.ContextKey5Description = source.ContextKey5Description
        target.ContextKey1Type = source.ContextKey1Type
        target.ContextKey2Type = source.ContextKey2Type
        target.ContextKey3Type = source.ContextKey3Type
        target.ContextKey4Type = source.ContextKey4Type
        target.ContextKey5Type = source.ContextKey5Type
        target.ID = source.ID
        target.ParameterProfile = source.ParameterProfile
        target.ParameterProfileVersion = source.ParameterProfileVersion
        target.Layout = source.Layout
        target.LayoutVersion = source.LayoutVersion
        target.Parent = source.Parent
        target.ParentVersion = source.ParentVersion
        target.ParentType = source.ParentType
        target.InfoCard = source.InfoCard
        target.InfoCardVersion = source.InfoCardVersion
        target.InfoCardNodeNumber = source.InfoCardNodeNumber
        target.InfoField = source.InfoField
        target.InfoFieldVersion = source.InfoFieldVersion
        target.InfoFieldNodeNumber = source.InfoFieldNodeNumber
        target.SpecSet = source.SpecSet
        target.LayoutDetails = source.LayoutDetails
        target.Request = source.Request

        Return target

    End Function

#End Region

#Region "PropertyCompare: PPSGGridFullDTO"

    ''' <summary>
    ''' Builds a new PPSGGridFullDTO from the shared 31-property block plus SpecSet and
    ''' LayoutDetails, 33 assignments in all. Unlike the specification and request grids, it carries
    ''' no extra specification or request member.
    ''' </summary>
    Public Shared Function Copy(ByVal source As PPSGGridFullDTO) As PPSGGridFullDTO

        If (source Is Nothing) Then Return Nothing

        Dim target As PPSGGridFullDTO = New PPSGGridFullDTO()

        target.CONTEXT = source.CONTEXT
        target.CONTEXT_KEY1 = source.CONTEXT_KEY1
        target.CONTEXT_KEY2 = source.CONTEXT_KEY2
        target.CONTEXT_KEY3 = source.CONTEXT_KEY3
        target.CONTEXT_KEY4 = source.CONTEXT_KEY4
        target.CONTEXT_KEY5 = source.CONTEXT_KEY5
        target.ContextDescription = source.ContextDescription
        target.ContextKey1Description = source.ContextKey1Description
        target.ContextKey2Description = source.ContextKey2Description
        target.ContextKey3Description = source.ContextKey3Description
        target.ContextKey4Description = source.ContextKey4Description
        target.ContextKey5Description = source.ContextKey5Description
        target.ContextKey1Type = source.ContextKey1Type
        target.ContextKey2Type = source.ContextKey2Type
        target.ContextKey3Type = source.ContextKey3Type
        target.ContextKey4Type = source.ContextKey4Type
        target.ContextKey5Type = source.ContextKey5Type
        target.ID = source.ID
        target.ParameterProfile = source.ParameterProfile
        target.ParameterProfileVersion = source.ParameterProfileVersion
        target.Layout = source.Layout
        target.LayoutVersion = source.LayoutVersion
        target.Parent = source.Parent
        target.ParentVersion = source.ParentVersion
        target.ParentType = source.ParentType
        target.InfoCard = source.InfoCard
        target.InfoCardVersion = source.InfoCardVersion
        target.InfoCardNodeNumber = source.InfoCardNodeNumber
        target.InfoField = source.InfoField
        target.InfoFieldVersion = source.InfoFieldVersion
        target.InfoFieldNodeNumber = source.InfoFieldNodeNumber
        target.SpecSet = source.SpecSet
        target.LayoutDetails = source.LayoutDetails

        Return target

    End Function

    ''' <summary>
    ''' Overwrites the 33 full-grid properties of an existing PPSGGridFullDTO and returns that
    ''' instance. It returns Nothing without writing anything when the counter check breaks or when
    ''' source or target is missing.
    ''' </summary>
    Public Shared Function Copy(ByVal source As PPSGGridFullDTO, ByVal target As PPSGGridFullDTO, ParamArray counter() As Integer) As PPSGGridFullDTO

        counter = HandleCounter(counter)
        If (ShouldBreak(counter)) Then Return Nothing
        If (source Is Nothing OrElse target Is Nothing) Then Return Nothing


        target.CONTEXT = source.CONTEXT
        target.CONTEXT_KEY1 = source.CONTEXT_KEY1
        target.CONTEXT_KEY2 = source.CONTEXT_KEY2
        target.CONTEXT_KEY3 = source.CONTEXT_KEY3
        target.CONTEXT_KEY4 = source.CONTEXT_KEY4
        target.CONTEXT_KEY5 = source.CONTEXT_KEY5
        target.ContextDescription = source.ContextDescription
        target.ContextKey1Description = source.ContextKey1Description
        target.ContextKey2Description = source.ContextKey2Description
        target.ContextKey3Description = source.ContextKey3Description
        target.ContextKey4Description = source.ContextKey4Description
        target.ContextKey5Description = source.ContextKey5Description
        target.ContextKey1Type = source.ContextKey1Type
        target.ContextKey2Type = source.ContextKey2Type
        target.ContextKey3Type = source.ContextKey3Type
        target.ContextKey4Type = source.ContextKey4Type
        target.ContextKey5Type = source.ContextKey5Type
        target.ID = source.ID
        target.ParameterProfile = source.ParameterProfile
        target.ParameterProfileVersion = source.ParameterProfileVersion
        target.Layout = source.Layout
        target.LayoutVersion = source.LayoutVersion
        target.Parent = source.Parent
        target.ParentVersion = source.ParentVersion
        target.ParentType = source.ParentType
        target.InfoCard = source.InfoCard
        target.InfoCardVersion = source.InfoCardVersion
        target.InfoCardNodeNumber = source.InfoCardNodeNumber
        target.InfoField = source.InfoField
        target.InfoFieldVersion = source.InfoFieldVersion
        target.InfoFieldNodeNumber = source.InfoFieldNodeNumber
        target.SpecSet = source.SpecSet
        ' LayoutDetails is the last assignment, so any property added to PPSGGridFullDTO after it
        ' must be listed here and in the allocating overload above.
        target.LayoutDetails = source.LayoutDetails

        Return target

    End Function

#End Region

#Region "PropertyCompare: ComponentListFullDTO"

    ''' <summary>
    ''' Builds a new ComponentListFullDTO from six properties: the components, the layout details,
    ''' the layout and its version, the format and the id. A Nothing source returns Nothing.
    ''' </summary>
    Public Shared Function Copy(ByVal source As ComponentListFullDTO) As ComponentListFullDTO

        If (source Is Nothing) Then Return Nothing

        Dim target As ComponentListFullDTO = New ComponentListFullDTO()

        ' Components is assigned as a whole value, with no loop over its entries, so each
        ' component entry is not copied separately.
        target.Components = source.Components
        target.LayoutDetails = source.LayoutDetails
        target.Layout = source.Layout
        target.LayoutVersion = source.LayoutVersion
        target.Format = source.Format
        target.Id = source.Id

        Return target

    End Function

    ''' <summary>
    ''' Writes the six component-list properties into an existing ComponentListFullDTO and returns
    ''' the target. It returns Nothing after counter handling when a break is signalled or when
    ''' either argument is missing.
    ''' </summary>
    Public Shared Function Copy(ByVal source As ComponentListFullDTO, ByVal target As ComponentListFullDTO, ParamArray counter() As Integer) As ComponentListFullDTO

        counter = HandleCounter(counter)
        If (ShouldBreak(counter)) Then Return Nothing
        If (source Is Nothing OrElse target Is Nothing) Then Return Nothing


        target.Components = source.Components
        target.LayoutDetails = source.LayoutDetails
        target.Layout = source.Layout
        target.LayoutVersion = source.LayoutVersion
        target.Format = source.Format
        target.Id = source.Id

        Return target

    End Function

#End Region

#Region "PropertyCompare: BillOfMaterialImplosionItemDTO"

    ''' <summary>
    ''' Builds a new BillOfMaterialImplosionItemDTO from 16 properties. These are the sequence and
    ''' level, the parent SP with its material value, version and location details, the matching
    ''' child SP fields, and the alternative, BOM usage, item number and recursion flag. A missing
    ''' source gives Nothing.
    ''' </summary>
    Public Shared Function Copy(ByVal source As BillOfMaterialImplosionItemDTO) As BillOfMaterialImplosionItemDTO

        If (source Is Nothing) Then Return Nothing

        Dim target As BillOfMaterialImplosionItemDTO = New BillOfMaterialImplosionItemDTO()

        target.Sequence = source.Sequence
        target.SP = source.SP
        target.MaterialValue = source.MaterialValue
        target.SP_Version = source.SP_Version
        target.Location = source.Location
        target.LocationShortDescription = source.LocationShortDescription
        ' The child fields mirror the parent fields above them. Note the differing spellings,
        ' SP_Version for the parent and ChildSpVersion for the child, when adding or renaming
        ' members.
        target.ChildSP = source.ChildSP
        target.ChildMaterialValue = source.ChildMaterialValue
        target.ChildSpVersion = source.ChildSpVersion
        target.ChildLocation = source.ChildLocation
        target.ChildLocationShortDescription = source.ChildLocationShortDescription
        target.Level = source.Level
        target.Alternative = source.Alternative
        target.BomUsage = source.BomUsage
        target.ItemNumber = source.ItemNumber
        target.IsRecursive = source.IsRecursive

        Return target

    End Function

    ''' <summary>
    ''' Overwrites the 16 implosion-item properties of an existing target and returns it. As with
    ''' every in-place overload in this class, the caller must check for Nothing, which stands for a
    ''' break, a missing source or a missing target.
    ''' </summary>
    Public Shared Function Copy(ByVal source As BillOfMaterialImplosionItemDTO, ByVal target As BillOfMaterialImplosionItemDTO, ParamArray counter() As Integer) As BillOfMaterialImplosionItemDTO

        counter = HandleCounter(counter)
        If (ShouldBreak(counter)) Then Return Nothing
        If (source Is Nothing OrElse target Is Nothing) Then Return Nothing


        target.Sequence = source.Sequence
        target.SP = source.SP
        target.MaterialValue = source.MaterialValue
        target.SP_Version = source.SP_Version
        target.Location = source.Location
        target.LocationShortDescription = source.LocationShortDescription
        target.ChildSP = source.ChildSP
        target.ChildMaterialValue = source.ChildMaterialValue
        target.ChildSpVersion = source.ChildSpVersion
        target.ChildLocation = source.ChildLocation
        target.ChildLocationShortDescription = source.ChildLocationShortDescription
        target.Level = source.Level
        target.Alternative = source.Alternative
        target.BomUsage = source.BomUsage
        target.ItemNumber = source.ItemNumber
        ' IsRecursive is copied as a plain value, so the copy reports the same recursion flag as
        ' the source. It is not recomputed from the level or from the child fields.
        target.IsRecursive = source.IsRecursive

        Return target

    End Function

#End Region

End Class
