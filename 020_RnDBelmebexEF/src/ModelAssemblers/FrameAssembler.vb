Imports System.Linq.Expressions
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Model.EF

Namespace ModelAssemblers

    ''' <summary>
    ''' Maps frame records (RndvFr) to and from the frame DTOs. The projections are expression
    ''' trees so Entity Framework can run them inside queries; they hold plain column assignments
    ''' only. Descriptions of related records (life cycle, specification type) are filled by the
    ''' callers.
    ''' </summary>
    Public Class FrameAssembler

#Region " Explicit projections "

        ''' <summary>
        ''' Only plain column-to-property assignments, so Entity Framework can translate the lambda
        ''' to SQL when it is used inside a query; an arbitrary method call here could stop that
        ''' translation. CONTEXT fills both FrameContext and Context. RndvFr_FullDto repeats the
        ''' same assignments, so a column added to one projection belongs in the other and in MapDto
        ''' to keep the three in step.
        ''' </summary>
        Friend Shared ReadOnly RndvFr_HeaderDto As Expression(Of Func(Of RndvFr, FrameHeaderDTO)) =
            Function(aSource As RndvFr) New FrameHeaderDTO With {
                .ID = aSource.FR,
                .FrameValue = aSource.FR_VALUE,
                .Version = aSource.FR_VERSION,
                .Description = aSource.DESCRIPTION,
                .CreatedBy = aSource.CREATED_BY,
                .CreatedOn = aSource.CREATED_ON,
                .SpecificationType = aSource.STYPE,
                .InheritAttribute = aSource.INHERIT_AU,
                .SpecificationLifeCycleId = aSource.SP_LC,
                .SpecificationLifeCycleVersion = aSource.SP_LC_VERSION,
                .FrameContext = aSource.CONTEXT,
                .Context = aSource.CONTEXT,
                .LogHistory = aSource.LOG_HS,
                .EffectiveFrom = aSource.EFFECTIVE_FROM,
                .EffectiveTill = aSource.EFFECTIVE_TILL,
                .ImageLink = aSource.IMG_LINK,
                .AllowAnyInfoProfile = aSource.ALLOW_ANY_IP,
                .ModifyReason = aSource.LAST_COMMENT,
                .UNIQUE_ID = aSource.UNIQUE_ID,
                .LifeCycle = aSource.LC,
                .LifecycleVersion = aSource.LC_VERSION,
                .Status = aSource.SS,
                .Active = aSource.ACTIVE,
                .AllowModify = aSource.ALLOW_MODIFY,
                .AccessRight = aSource.AR
            }

        ''' <summary>
        ''' The same columns as RndvFr_HeaderDto, into a full DTO whose collections the caller
        ''' fills afterwards.
        ''' </summary>
        Friend Shared ReadOnly RndvFr_FullDto As Expression(Of Func(Of RndvFr, FrameFullDTO)) =
            Function(aSource As RndvFr) New FrameFullDTO With {
                .ID = aSource.FR,
                .FrameValue = aSource.FR_VALUE,
                .Version = aSource.FR_VERSION,
                .Description = aSource.DESCRIPTION,
                .CreatedBy = aSource.CREATED_BY,
                .CreatedOn = aSource.CREATED_ON,
                .SpecificationType = aSource.STYPE,
                .InheritAttribute = aSource.INHERIT_AU,
                .SpecificationLifeCycleId = aSource.SP_LC,
                .SpecificationLifeCycleVersion = aSource.SP_LC_VERSION,
                .FrameContext = aSource.CONTEXT,
                .Context = aSource.CONTEXT,
                .LogHistory = aSource.LOG_HS,
                .EffectiveFrom = aSource.EFFECTIVE_FROM,
                .EffectiveTill = aSource.EFFECTIVE_TILL,
                .ImageLink = aSource.IMG_LINK,
                .AllowAnyInfoProfile = aSource.ALLOW_ANY_IP,
                .ModifyReason = aSource.LAST_COMMENT,
                .UNIQUE_ID = aSource.UNIQUE_ID,
                .LifeCycle = aSource.LC,
                .LifecycleVersion = aSource.LC_VERSION,
                .Status = aSource.SS,
                .Active = aSource.ACTIVE,
                .AllowModify = aSource.ALLOW_MODIFY,
                .AccessRight = aSource.AR
            }

        ''' <summary>
        ''' Shared by every instance of the assembler and Nothing until RndvFr_FullDtoCompiled is
        ''' first read; Map is the only member of this class that reads that property.
        ''' </summary>
        Private Shared _RndvFr_FullDtoCompiled As Func(Of RndvFr, FrameFullDTO)
        ''' <summary>
        ''' Compiled on first use and cached, so in-memory mapping reuses the query projection.
        ''' </summary>
        Friend Shared ReadOnly Property RndvFr_FullDtoCompiled As Func(Of RndvFr, FrameFullDTO)
            Get
                ' Expression.Compile builds a delegate at run time, which costs far more than
                ' calling it. So the compile is done once and the delegate is kept in the shared
                ' field, and later reads skip it.
                If _RndvFr_FullDtoCompiled Is Nothing Then _RndvFr_FullDtoCompiled = RndvFr_FullDto.Compile()
                Return _RndvFr_FullDtoCompiled
            End Get
        End Property

#End Region

#Region " Explicit mapping "

        ''' <summary>
        ''' A full DTO of the record's columns; its collections stay empty.
        ''' </summary>
        Friend Function Map(ByVal aSource As RndvFr) As FrameFullDTO
            ' Runs the compiled projection on an object already in memory, so it sets exactly the
            ' columns a query using RndvFr_FullDto would. Because the lambda reads aSource's
            ' members directly, a Nothing aSource ends in a NullReferenceException rather than an
            ' ArgumentNullException.
            Return RndvFr_FullDtoCompiled(aSource)
        End Function

        ''' <summary>
        ''' Writes the DTO's values onto the record's columns (the reverse of Map).
        ''' </summary>
        Friend Sub MapDto(ByVal aSource As FrameHeaderDTO, ByVal aDestination As RndvFr)
            ' The check runs before any column is written, so a failing call leaves aDestination
            ' unchanged. aDestination itself is not checked, and a Nothing one fails at the first
            ' assignment.
            If aSource Is Nothing Then
                Throw New ArgumentNullException(NameOf(aSource))
            End If
            ' ID is nullable on the DTO: a frame with ID = Nothing writes FR = 0, and ID = 42
            ' writes 42.
            aDestination.FR = aSource.ID.GetValueOrDefault()
            aDestination.FR_VALUE = aSource.FrameValue
            aDestination.FR_VERSION = aSource.Version
            aDestination.DESCRIPTION = aSource.Description
            aDestination.CREATED_BY = aSource.CreatedBy
            aDestination.CREATED_ON = aSource.CreatedOn
            aDestination.STYPE = aSource.SpecificationType
            aDestination.INHERIT_AU = aSource.InheritAttribute
            aDestination.SP_LC = aSource.SpecificationLifeCycleId
            aDestination.SP_LC_VERSION = aSource.SpecificationLifeCycleVersion
            ' CONTEXT is taken from FrameContext only. The projections fill Context with the same
            ' column, but a change made to Context alone never reaches the record.
            aDestination.CONTEXT = aSource.FrameContext
            ' LOG_HS here and UNIQUE_ID below are written from the DTO, whereas
            ' SpecificationAssembler's reverse Map leaves those two columns of its record as they
            ' were.
            aDestination.LOG_HS = aSource.LogHistory
            aDestination.EFFECTIVE_FROM = aSource.EffectiveFrom
            aDestination.EFFECTIVE_TILL = aSource.EffectiveTill
            aDestination.IMG_LINK = aSource.ImageLink
            aDestination.ALLOW_ANY_IP = aSource.AllowAnyInfoProfile
            ' The projections read LAST_COMMENT into ModifyReason, so a DTO mapped from a record
            ' and written back keeps the same comment.
            aDestination.LAST_COMMENT = aSource.ModifyReason
            aDestination.UNIQUE_ID = aSource.UNIQUE_ID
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
