Imports System.Linq.Expressions
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Model.EF

Namespace ModelAssemblers

    ''' <summary>
    ''' Maps material records (RndvMaterial) to and from MaterialDTO. Plants, attributes and
    ''' translations are filled by the callers.
    ''' </summary>
    Public Class MaterialAssembler

#Region " Explicit projections "

        ''' <summary>
        ''' Plain column assignments usable inside queries. They cover the same eleven columns that
        ''' MapDto writes back, so mapping a record to a DTO and back rewrites exactly those
        ''' columns.
        ''' </summary>
        Friend Shared ReadOnly RndvMaterial_HeaderDto As Expression(Of Func(Of RndvMaterial, MaterialDTO)) =
            Function(aSource As RndvMaterial) New MaterialDTO With {
                .ID = aSource.MA,
                .MaterialValue = aSource.MA_VALUE,
                .Description = aSource.DESCRIPTION,
                .BaseUom = aSource.BASE_UOM,
                .MaterialSource = aSource.MA_SOURCE,
                .BaseConvFactor = aSource.BASE_CONV_FACTOR,
                .BaseToUnit = aSource.BASE_TO_UNIT,
                .DateImported = aSource.DATE_IMPORTED,
                .IsActive = aSource.ACTIVE,
                .LogHistory = aSource.LOG_HS,
                .BaseQuantity = aSource.BASE_QUANTITY
            }

        ''' <summary>
        ''' Nothing until RndvMaterial_HeaderDtoCompiled is first read; shared by all instances.
        ''' </summary>
        Private Shared _RndvMaterial_HeaderDtoCompiled As Func(Of RndvMaterial, MaterialDTO)
        Private Shared ReadOnly Property RndvMaterial_HeaderDtoCompiled As Func(Of RndvMaterial, MaterialDTO)
            Get
                ' Compiles once on first use; the one-argument Map from a record is the only
                ' reader.
                If _RndvMaterial_HeaderDtoCompiled Is Nothing Then _RndvMaterial_HeaderDtoCompiled = RndvMaterial_HeaderDto.Compile()
                Return _RndvMaterial_HeaderDtoCompiled
            End Get
        End Property

#End Region

#Region " Explicit mapping "

        Friend Function Map(ByVal aSource As RndvMaterial) As MaterialDTO
            Return RndvMaterial_HeaderDtoCompiled(aSource)
        End Function

        ''' <summary>
        ''' A new record holding the DTO's values.
        ''' </summary>
        Friend Function Map(ByVal aSource As MaterialDTO) As RndvMaterial
            ' Delegates to MapDto with a fresh record, so the same null check applies: a Nothing
            ' aSource throws ArgumentNullException and no record is returned.
            Return MapDto(aSource, New RndvMaterial())
        End Function

        ''' <summary>
        ''' Writes the DTO's values onto the record (a new one when aDestination is Nothing) and
        ''' returns it.
        ''' </summary>
        Friend Function MapDto(ByVal aSource As MaterialDTO, ByVal aDestination As RndvMaterial) As RndvMaterial
            If aSource Is Nothing Then
                Throw New ArgumentNullException(NameOf(aSource))
            End If
            ' Unlike the frame and specification writers, this one accepts a Nothing aDestination:
            ' a new record is created, filled and returned.
            If aDestination Is Nothing Then aDestination = New RndvMaterial()
            ' ID = Nothing, as on a material not yet stored, writes MA = 0.
            aDestination.MA = aSource.ID.GetValueOrDefault()
            aDestination.MA_VALUE = aSource.MaterialValue
            aDestination.DESCRIPTION = aSource.Description
            aDestination.BASE_UOM = aSource.BaseUom
            aDestination.MA_SOURCE = aSource.MaterialSource
            aDestination.BASE_CONV_FACTOR = aSource.BaseConvFactor
            aDestination.BASE_TO_UNIT = aSource.BaseToUnit
            aDestination.DATE_IMPORTED = aSource.DateImported
            aDestination.ACTIVE = aSource.IsActive
            aDestination.LOG_HS = aSource.LogHistory
            aDestination.BASE_QUANTITY = aSource.BaseQuantity
            ' Returns the instance written to, which is the caller's own record when one was
            ' given, so the result can be used without checking which case applied.
            Return aDestination
        End Function

#End Region

    End Class

End Namespace
