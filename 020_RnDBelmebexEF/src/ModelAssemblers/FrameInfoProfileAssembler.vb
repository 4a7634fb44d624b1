Imports System.Linq.Expressions
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace ModelAssemblers

    ''' <summary>
    ''' Maps a frame's info profiles (RndvFrIp) to and from FrameInfoProfileFullDTO, and the
    ''' attribute values of a frame's info profile (RndvFrIpAu) to attribute DTOs. The info
    ''' profile's own descriptions and the attributes are filled by the callers.
    ''' </summary>
    Public Class FrameInfoProfileAssembler

#Region " Info profile "

        ''' <summary>
        ''' Column assignments only, so the lambda can run inside an Entity Framework query as well
        ''' as compiled in memory. DSP_TITLE is read into DisplayTitle here, but the reverse Map
        ''' writes no DSP_TITLE and takes a header DTO, so a display title changed on the DTO is not
        ''' written back to the record.
        ''' </summary>
        Friend Shared ReadOnly RndvFrIp_FullDto As Expression(Of Func(Of RndvFrIp, FrameInfoProfileFullDTO)) =
            Function(aSource As RndvFrIp) New FrameInfoProfileFullDTO With {
                .FR = aSource.FR,
                .Version = aSource.FR_VERSION,
                .FrameValue = aSource.FR_VALUE,
                .FrameContext = aSource.CONTEXT,
                .IP = aSource.IP,
                .IP_Version = aSource.IP_VERSION,
                .Sequence = aSource.SEQ,
                .Position = aSource.POSITION,
                .IsProtected = aSource.IS_PROTECTED,
                .FrequencyType = aSource.FREQ_TP,
                .FrequencyValue = aSource.FREQ_VAL,
                .FrequencyUnit = aSource.FREQ_UNIT,
                .InvertFrequency = aSource.INVERT_FREQ,
                .LastScheduled = aSource.LAST_SCHED,
                .LastCount = aSource.LAST_CNT,
                .LastValue = aSource.LAST_VAL,
                .InheritAttributes = aSource.INHERIT_AU,
                .ImageLink = aSource.IMG_LINK,
                .DisplayTitle = aSource.DSP_TITLE
            }

        ''' <summary>
        ''' Shared across instances and Nothing until RndvFrIp_FullDtoCompiled is first read.
        ''' </summary>
        Private Shared _RndvFrIp_FullDtoCompiled As Func(Of RndvFrIp, FrameInfoProfileFullDTO)
        ''' <summary>
        ''' Private, so the one-argument Map is its only reader; code outside the class gets the
        ''' mapping through Map.
        ''' </summary>
        Private Shared ReadOnly Property RndvFrIp_FullDtoCompiled As Func(Of RndvFrIp, FrameInfoProfileFullDTO)
            Get
                ' Compiles the expression on the first read only; every later call of Map reuses
                ' the same delegate instead of paying the compile cost again.
                If _RndvFrIp_FullDtoCompiled Is Nothing Then _RndvFrIp_FullDtoCompiled = RndvFrIp_FullDto.Compile()
                Return _RndvFrIp_FullDtoCompiled
            End Get
        End Property

        ''' <summary>
        ''' This is the record-to-DTO direction of the two Map overloads; the two-argument overload
        ''' writes the other way. A Nothing aSource throws a NullReferenceException from inside the
        ''' delegate, as the projection reads its members directly.
        ''' </summary>
        Friend Function Map(ByVal aSource As RndvFrIp) As FrameInfoProfileFullDTO
            Return RndvFrIp_FullDtoCompiled(aSource)
        End Function

        ''' <summary>
        ''' Writes the DTO's values onto the record's columns (the reverse of Map).
        ''' </summary>
        Friend Sub Map(ByVal aSource As FrameInfoProfileHeaderDTO, ByVal aDestination As RndvFrIp)
            ' The guard covers aSource only and runs before any column is set; a Nothing
            ' aDestination fails at the first assignment.
            If aSource Is Nothing Then
                Throw New ArgumentNullException(NameOf(aSource))
            End If
            ' The key columns FR, FR_VERSION, IP, IP_VERSION and SEQ are nullable on the DTO and
            ' turn Nothing into 0. A DTO with IP = 12 and Sequence = Nothing writes IP 12 and SEQ
            ' 0, so afterwards an unset key part cannot be told apart from a real 0.
            aDestination.FR = aSource.FR.GetValueOrDefault()
            aDestination.FR_VERSION = aSource.Version.GetValueOrDefault()
            aDestination.CONTEXT = aSource.FrameContext
            aDestination.IP = aSource.IP.GetValueOrDefault()
            aDestination.IP_VERSION = aSource.IP_Version.GetValueOrDefault()
            aDestination.SEQ = aSource.Sequence.GetValueOrDefault()
            ' The remaining columns are copied as the DTO holds them, without any default.
            aDestination.POSITION = aSource.Position
            aDestination.IS_PROTECTED = aSource.IsProtected
            aDestination.FREQ_TP = aSource.FrequencyType
            aDestination.FREQ_VAL = aSource.FrequencyValue
            aDestination.FREQ_UNIT = aSource.FrequencyUnit
            aDestination.INVERT_FREQ = aSource.InvertFrequency
            aDestination.LAST_SCHED = aSource.LastScheduled
            aDestination.LAST_CNT = aSource.LastCount
            aDestination.LAST_VAL = aSource.LastValue
            aDestination.INHERIT_AU = aSource.InheritAttributes
            aDestination.IMG_LINK = aSource.ImageLink
        End Sub

#End Region

#Region " Info profile attributes "

        ''' <summary>
        ''' When the attribute definition is not loaded its fields get the defaults: not protected,
        ''' single valued, no new values, no value list, comment requirement unset.
        ''' </summary>
        Friend Shared ReadOnly RndvFrIpAu_Dto As Expression(Of Func(Of RndvFrIpAu, AttributeDTO)) =
            Function(aSource As RndvFrIpAu) New AttributeDTO With {
                .ParentId = aSource.FR,
                .ParentVersion = aSource.FR_VERSION,
                .SecondaryParentId = aSource.IP,
                .SecondaryParentVersion = aSource.IP_VERSION,
                .SecondaryParentSequence = aSource.SEQ,
                .ID = aSource.AU,
                .ObjectVersion = aSource.AU_VERSION,
                .Sequence = aSource.AUSEQ,
                .Value = aSource.VALUE,
                .ShortDescription = If(aSource.RndvAu Is Nothing, Nothing, aSource.RndvAu.SHORT_DESC),
                .Description = If(aSource.RndvAu Is Nothing, Nothing, aSource.RndvAu.DESCRIPTION),
                .Format = If(aSource.RndvAu Is Nothing, Nothing, aSource.RndvAu.FORMAT),
                .IsProtected = If(aSource.RndvAu Is Nothing, ThreeState.No, aSource.RndvAu.IS_PROTECTED),
                .IsSingleValued = If(aSource.RndvAu Is Nothing, NullableBool.True, aSource.RndvAu.SINGLE_VALUED),
                .AllowsNewValues = If(aSource.RndvAu Is Nothing, NullableBool.False, aSource.RndvAu.NEW_VAL_ALLOWED),
                .ValueListType = If(aSource.RndvAu Is Nothing, ValueListType.None, aSource.RndvAu.VALUE_LIST_TP),
                .CommentRequired = If(aSource.RndvAu Is Nothing, NullableBool.Undefined, aSource.RndvAu.COMMENT_REQUIRED)
            }

        ''' <summary>
        ''' Shared and Nothing until RndvFrIpAu_DtoCompiled is first read.
        ''' </summary>
        Private Shared _RndvFrIpAu_DtoCompiled As Func(Of RndvFrIpAu, AttributeDTO)
        ''' <summary>
        ''' Compiled on first use and cached.
        ''' </summary>
        Friend Shared ReadOnly Property RndvFrIpAu_DtoCompiled As Func(Of RndvFrIpAu, AttributeDTO)
            Get
                ' In the compiled delegate the RndvAu Is Nothing tests run on the in-memory
                ' object, so a record read without its attribute definition still maps, taking the
                ' defaults, instead of throwing. The first read compiles the expression, and later
                ' reads reuse the delegate.
                If _RndvFrIpAu_DtoCompiled Is Nothing Then _RndvFrIpAu_DtoCompiled = RndvFrIpAu_Dto.Compile()
                Return _RndvFrIpAu_DtoCompiled
            End Get
        End Property

#End Region

    End Class

End Namespace
