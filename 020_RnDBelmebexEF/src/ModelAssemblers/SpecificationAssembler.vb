Imports System.Linq.Expressions
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Model.EF

Namespace ModelAssemblers

    ''' <summary>
    ''' Maps specification records (RndvSp) to and from the specification DTOs. The projections
    ''' are expression trees so Entity Framework can run them inside queries; they hold plain
    ''' column assignments only. Descriptions of related records, material, attributes, info cards
    ''' and access rights are filled by the callers.
    ''' </summary>
    Public Class SpecificationAssembler

#Region " Explicit projections "

        ''' <summary>
        ''' Column assignments only, so Entity Framework can run the projection inside a query.
        ''' CREATED_BY and CONTEXT are coalesced with If(..., 0D): a record with CONTEXT empty gives
        ''' Context = 0, and because the reverse Map writes Context back, such a record holds 0
        ''' instead of nothing after a round trip. LAST_COMMENT fills both LastComment and
        ''' ModifyReason, but only ModifyReason is written back.
        ''' </summary>
        Friend Shared ReadOnly RndvSp_HeaderDto As Expression(Of Func(Of RndvSp, SpecificationHeaderDTO)) =
            Function(aSource As RndvSp) New SpecificationHeaderDTO With {
                .ID = aSource.SP,
                .SpecificationValue = aSource.SP_VALUE,
                .Version = aSource.SP_VERSION,
                .Description = aSource.DESCRIPTION,
                .LastStatusChange = aSource.LAST_STATUS_CHANGE,
                .CreatedBy = If(aSource.CREATED_BY, 0D),
                .CreatedOn = aSource.CREATED_ON,
                .FrameId = aSource.FR,
                .FrameVersion = aSource.FR_VERSION,
                .SP_Type = aSource.STYPE,
                .MaterialId = aSource.MA,
                .AllowAnyInfoProfile = aSource.ALLOW_ANY_IP,
                .Context = If(aSource.CONTEXT, 0D),
                .UNIQUE_ID = aSource.UNIQUE_ID,
                .LastComment = aSource.LAST_COMMENT,
                .ModifyReason = aSource.LAST_COMMENT,
                .LifeCycle = aSource.LC,
                .LifecycleVersion = aSource.LC_VERSION,
                .Status = aSource.SS,
                .Active = aSource.ACTIVE,
                .AllowModify = aSource.ALLOW_MODIFY,
                .AccessRight = aSource.AR
            }

        ''' <summary>
        ''' The same columns as RndvSp_HeaderDto, into a full DTO whose collections the caller
        ''' fills afterwards.
        ''' </summary>
        Friend Shared ReadOnly RndvSp_FullDto As Expression(Of Func(Of RndvSp, SpecificationFullDTO)) =
            Function(aSource As RndvSp) New SpecificationFullDTO With {
                .ID = aSource.SP,
                .SpecificationValue = aSource.SP_VALUE,
                .Version = aSource.SP_VERSION,
                .Description = aSource.DESCRIPTION,
                .LastStatusChange = aSource.LAST_STATUS_CHANGE,
                .CreatedBy = If(aSource.CREATED_BY, 0D),
                .CreatedOn = aSource.CREATED_ON,
                .FrameId = aSource.FR,
                .FrameVersion = aSource.FR_VERSION,
                .SP_Type = aSource.STYPE,
                .MaterialId = aSource.MA,
                .AllowAnyInfoProfile = aSource.ALLOW_ANY_IP,
                .Context = If(aSource.CONTEXT, 0D),
                .UNIQUE_ID = aSource.UNIQUE_ID,
                .LastComment = aSource.LAST_COMMENT,
                .ModifyReason = aSource.LAST_COMMENT,
                .LifeCycle = aSource.LC,
                .LifecycleVersion = aSource.LC_VERSION,
                .Status = aSource.SS,
                .Active = aSource.ACTIVE,
                .AllowModify = aSource.ALLOW_MODIFY,
                .AccessRight = aSource.AR
            }

        ''' <summary>
        ''' Shared and Nothing until RndvSp_HeaderDtoCompiled is first read. The property is
        ''' private, so the record-to-header Map is its only reader.
        ''' </summary>
        Private Shared _RndvSp_HeaderDtoCompiled As Func(Of RndvSp, SpecificationHeaderDTO)
        ''' <summary>
        ''' Compiled on first use and cached, so in-memory mapping reuses the query projection.
        ''' </summary>
        Private Shared ReadOnly Property RndvSp_HeaderDtoCompiled As Func(Of RndvSp, SpecificationHeaderDTO)
            Get
                ' The expression is compiled on the first call of Map and the delegate is kept;
                ' later calls only invoke it.
                If _RndvSp_HeaderDtoCompiled Is Nothing Then _RndvSp_HeaderDtoCompiled = RndvSp_HeaderDto.Compile()
                Return _RndvSp_HeaderDtoCompiled
            End Get
        End Property

#End Region

#Region " Explicit mapping "

        ''' <summary>
        ''' Applies the compiled header projection to a record already loaded, so the same
        ''' coalescing and column choice hold in memory as in a query. A Nothing aSource throws a
        ''' NullReferenceException from the delegate, not an ArgumentNullException.
        ''' </summary>
        Friend Function Map(ByVal aSource As RndvSp) As SpecificationHeaderDTO
            Return RndvSp_HeaderDtoCompiled(aSource)
        End Function

        ''' <summary>
        ''' A full DTO carrying the header's values; its collections stay as a new full DTO has them.
        ''' </summary>
        Friend Function Map(ByVal aSource As SpecificationHeaderDTO) As SpecificationFullDTO
            ' Copies property by property in memory, not through an expression, so it cannot run
            ' inside a query. It carries over the descriptions, context keys and flags the caller
            ' has already filled on the header, which the record projections leave unset. There is
            ' no null check, so a Nothing aSource ends in a NullReferenceException.
            Return New SpecificationFullDTO With {
                .ID = aSource.ID,
                .SpecificationValue = aSource.SpecificationValue,
                .Version = aSource.Version,
                .Description = aSource.Description,
                .FrameShortDescription = aSource.FrameShortDescription,
                .FrameDescription = aSource.FrameDescription,
                .LastStatusChange = aSource.LastStatusChange,
                .CreatedBy = aSource.CreatedBy,
                .CreatedByUserName = aSource.CreatedByUserName,
                .CreatedOn = aSource.CreatedOn,
                .FrameId = aSource.FrameId,
                .FrameVersion = aSource.FrameVersion,
                .LifecycleVersion = aSource.LifecycleVersion,
                .LifeCycleDescription = aSource.LifeCycleDescription,
                .StatusStyle1 = aSource.StatusStyle1,
                .Comment = aSource.Comment,
                .LastComment = aSource.LastComment,
                .SP_Type = aSource.SP_Type,
                .TemplateShortDescription = aSource.TemplateShortDescription,
                .EffectiveFrom = aSource.EffectiveFrom,
                .EffectiveTill = aSource.EffectiveTill,
                .MaterialId = aSource.MaterialId,
                .MaterialBaseUnit = aSource.MaterialBaseUnit,
                .MaterialBaseToUnit = aSource.MaterialBaseToUnit,
                .AllowAnyInfoProfile = aSource.AllowAnyInfoProfile,
                .Context = aSource.Context,
                .IsPhantom = aSource.IsPhantom,
                .UNIQUE_ID = aSource.UNIQUE_ID,
                .ModifyReason = aSource.ModifyReason,
                .PreActiveStatus = aSource.PreActiveStatus,
                .PEDLow = aSource.PEDLow,
                .PEDHigh = aSource.PEDHigh,
                .LifeCycle = aSource.LifeCycle,
                .StatusDescription = aSource.StatusDescription,
                .Active = aSource.Active,
                .Status = aSource.Status,
                .ContextDescription = aSource.ContextDescription,
                .ContextKey1 = aSource.ContextKey1,
                .ContextKey2 = aSource.ContextKey2,
                .ContextKey3 = aSource.ContextKey3,
                .ContextKey4 = aSource.ContextKey4,
                .ContextKey5 = aSource.ContextKey5,
                .ContextKey1Description = aSource.ContextKey1Description,
                .ContextKey2Description = aSource.ContextKey2Description,
                .ContextKey3Description = aSource.ContextKey3Description,
                .ContextKey4Description = aSource.ContextKey4Description,
                .ContextKey5Description = aSource.ContextKey5Description,
                .Information = aSource.Information,
                .HasDocumentsInInfofield = aSource.HasDocumentsInInfofield,
                .Level = aSource.Level,
                .IsFromExternalSystem = aSource.IsFromExternalSystem,
                .AllowModify = aSource.AllowModify,
                .AccessRight = aSource.AccessRight
            }
        End Function

        ''' <summary>
        ''' Writes the DTO's values onto the record's columns. The unique id and history flag of
        ''' the record stay as they are.
        ''' </summary>
        Friend Sub Map(ByVal aSource As SpecificationHeaderDTO, ByVal aDestination As RndvSp)
            ' Guards aSource only, before any column is written; a Nothing aDestination fails at
            ' the first assignment.
            If aSource Is Nothing Then
                Throw New ArgumentNullException(NameOf(aSource))
            End If
            ' ID and Version are nullable on the DTO and become 0 when unset. A header built for a
            ' new specification with ID = Nothing and Version = Nothing writes SP = 0 and
            ' SP_VERSION = 0.
            aDestination.SP = aSource.ID.GetValueOrDefault()
            aDestination.SP_VALUE = aSource.SpecificationValue
            aDestination.SP_VERSION = aSource.Version.GetValueOrDefault()
            aDestination.DESCRIPTION = aSource.Description
            aDestination.LAST_STATUS_CHANGE = aSource.LastStatusChange
            ' CREATED_BY is written as the DTO holds it. A DTO that came from RndvSp_HeaderDto has
            ' 0 there for a record whose CREATED_BY was empty, so writing it back stores 0.
            aDestination.CREATED_BY = aSource.CreatedBy
            aDestination.CREATED_ON = aSource.CreatedOn
            ' FR and FR_VERSION are copied unchanged; this method makes no check that a frame with
            ' those values exists.
            aDestination.FR = aSource.FrameId
            aDestination.FR_VERSION = aSource.FrameVersion
            aDestination.STYPE = aSource.SP_Type
            aDestination.MA = aSource.MaterialId
            aDestination.ALLOW_ANY_IP = aSource.AllowAnyInfoProfile
            ' CONTEXT is written from the DTO's Context, not from a separate frame-context field
            ' as in the frame writer.
            aDestination.CONTEXT = aSource.Context
            ' ModifyReason, not LastComment, goes to LAST_COMMENT. A caller that sets only
            ' LastComment on the DTO leaves the record's comment as ModifyReason had it.
            aDestination.LAST_COMMENT = aSource.ModifyReason
            ' LC, LC_VERSION, SS, ACTIVE, ALLOW_MODIFY and AR are copied verbatim; this method
            ' does not check them against each other or against the life cycle.
            aDestination.LC = aSource.LifeCycle
            aDestination.LC_VERSION = aSource.LifecycleVersion
            aDestination.SS = aSource.Status
            aDestination.ACTIVE = aSource.Active
            aDestination.ALLOW_MODIFY = aSource.AllowModify
            aDestination.AR = aSource.AccessRight
        End Sub

#End Region

    End Class

End Namespace
