' Copies values between bill-of-material DTOs and request-class DTOs. Each type has two forms: a
' one-argument Copy that builds a fresh instance from an object initializer, and a source/target
' Copy that overwrites an existing target and returns that same target. Every property is assigned
' straight across with no nested Copy call, so each value is handed on as it stands rather than
' copied recursively. The source/target forms first pass counter through HandleCounter and stop
' with Nothing when ShouldBreak says so, and only then check for null arguments. The
' explosion-parameters type has only the source/target form here.
Partial Public Class DeepCopy

    ''' <summary>
    ''' Fills target with the ten explosion settings from source and returns target itself, so the
    ''' result is the caller's own object, not a new one. Because counter is a ParamArray, callers
    ''' may leave it out; Visual Basic then passes an empty array, and that is what HandleCounter
    ''' receives first.
    ''' </summary>
    Public Shared Function Copy(source As BusinessLayer.Interfaces.Model.BillOfMaterialExplosionParametersDTO, target As BusinessLayer.Interfaces.Model.BillOfMaterialExplosionParametersDTO, ParamArray counter As Integer()) As BusinessLayer.Interfaces.Model.BillOfMaterialExplosionParametersDTO
        counter = HandleCounter(counter)
        ' When ShouldBreak reports true, the method returns Nothing before looking at source or
        ' target, so target is left untouched. Callers get the same Nothing they would get for a
        ' null argument.
        If ShouldBreak(counter) Then Return Nothing
        ' If either argument is missing, the call ends with Nothing and writes no field, so there
        ' is never a partial copy.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.SP = source.SP
        target.SP_Version = source.SP_Version
        target.Alternative = source.Alternative
        target.Location = source.Location
        target.BomUsage = source.BomUsage
        target.ItemNumber = source.ItemNumber
        target.ExplosionDate = source.ExplosionDate
        target.IsDevelopment = source.IsDevelopment
        ' BaseQuantity and Unit are copied together as plain values, and nothing here rescales the
        ' quantity to another unit.
        target.BaseQuantity = source.BaseQuantity
        target.Unit = source.Unit
        Return target
    End Function

    ''' <summary>
    ''' Builds a new key object that holds the ten identifying values of source. A null source
    ''' yields Nothing rather than an empty key.
    ''' </summary>
    Public Shared Function Copy(source As BusinessLayer.Interfaces.Model.BillOfMaterialHeaderKeyDTO) As BusinessLayer.Interfaces.Model.BillOfMaterialHeaderKeyDTO
        If source Is Nothing Then Return Nothing
        Dim result As New BusinessLayer.Interfaces.Model.BillOfMaterialHeaderKeyDTO With
                {
                    .SP = source.SP,
                    .SP_Version = source.SP_Version,
                    .Alternative = source.Alternative,
                    .Location = source.Location,
                    .BomUsage = source.BomUsage,
                    .ItemNumber = source.ItemNumber,
                    .InfoCardNodeNumber = source.InfoCardNodeNumber,
                    .InfoFieldNodeNumber = source.InfoFieldNodeNumber,
                    .InfoCard = source.InfoCard,
                    .InfoField = source.InfoField
                }
        Return result
    End Function
    ''' <summary>
    ''' Writes the same ten key values as the one-argument form, but into an existing target, so any
    ''' reference the caller already holds to target sees the change.
    ''' </summary>
    Public Shared Function Copy(source As BusinessLayer.Interfaces.Model.BillOfMaterialHeaderKeyDTO, target As BusinessLayer.Interfaces.Model.BillOfMaterialHeaderKeyDTO, ParamArray counter As Integer()) As BusinessLayer.Interfaces.Model.BillOfMaterialHeaderKeyDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        target.SP = source.SP
        target.SP_Version = source.SP_Version
        target.Alternative = source.Alternative
        target.Location = source.Location
        target.BomUsage = source.BomUsage
        target.ItemNumber = source.ItemNumber
        target.InfoCardNodeNumber = source.InfoCardNodeNumber
        target.InfoFieldNodeNumber = source.InfoFieldNodeNumber
        target.InfoCard = source.InfoCard
        target.InfoField = source.InfoField

        Return target
    End Function
    ''' <summary>
    ''' Builds a new header from source, starting with the same ten key values as
    ''' BillOfMaterialHeaderKeyDTO and then adding the descriptive, quantity and layout values. If a
    ''' property is added to the key, both this initializer and the source/target header copy below
    ''' need it too. Otherwise the new object keeps the property's default and the target keeps its
    ''' old value.
    ''' </summary>
    Public Shared Function Copy(source As BusinessLayer.Interfaces.Model.BillOfMaterialHeaderDTO) As BusinessLayer.Interfaces.Model.BillOfMaterialHeaderDTO
        If source Is Nothing Then Return Nothing
        Dim result As New BusinessLayer.Interfaces.Model.BillOfMaterialHeaderDTO With
                {
                    .SP = source.SP,
                    .SP_Version = source.SP_Version,
                    .Alternative = source.Alternative,
                    .Location = source.Location,
                    .BomUsage = source.BomUsage,
                    .ItemNumber = source.ItemNumber,
                    .InfoCardNodeNumber = source.InfoCardNodeNumber,
                    .InfoFieldNodeNumber = source.InfoFieldNodeNumber,
                    .InfoCard = source.InfoCard,
                    .InfoField = source.InfoField,
                    .MaterialValue = source.MaterialValue,
                    .Description = source.Description,
                    .LocationDescription = source.LocationDescription,
                    .BomUsageDescription = source.BomUsageDescription,
                    .BaseQuantity = source.BaseQuantity,
                    .StringBaseQuantity = source.StringBaseQuantity,
                    .Unit = source.Unit,
                    .ConversionFactor = source.ConversionFactor,
                    .StringConversionFactor = source.StringConversionFactor,
                    .ToUnit = source.ToUnit,
                    .CalculationFlag = source.CalculationFlag,
                    .MinQuantity = source.MinQuantity,
                    .StringMinQuantity = source.StringMinQuantity,
                    .MaxQuantity = source.MaxQuantity,
                    .StringMaxQuantity = source.StringMaxQuantity,
                    .PlannedEffectiveDate = source.PlannedEffectiveDate,
                    .ConversionQuantity = source.ConversionQuantity,
                    .StringConversionQuantity = source.StringConversionQuantity,
                    .DefaultLayout = source.DefaultLayout,
                    .DefaultLayoutVersion = source.DefaultLayoutVersion,
                    .EnableEditing = source.EnableEditing,
                    .AllowPlantInitialization = source.AllowPlantInitialization,
                    .InitialPlant = source.InitialPlant,
                    .GridHeight = source.GridHeight,
                    .LogHistory = source.LogHistory,
                    .Format = source.Format
                }
        Return result
    End Function
    ''' <summary>
    ''' Overwrites all 36 header values on target, in the same order as the initializer above, and
    ''' returns target. On a break or a null argument it returns Nothing before any write.
    ''' </summary>
    Public Shared Function Copy(source As BusinessLayer.Interfaces.Model.BillOfMaterialHeaderDTO, target As BusinessLayer.Interfaces.Model.BillOfMaterialHeaderDTO, ParamArray counter As Integer()) As BusinessLayer.Interfaces.Model.BillOfMaterialHeaderDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        target.SP = source.SP
        target.SP_Version = source.SP_Version
        target.Alternative = source.Alternative
        target.Location = source.Location
        target.BomUsage = source.BomUsage
        target.ItemNumber = source.ItemNumber
        target.InfoCardNodeNumber = source.InfoCardNodeNumber
        target.InfoFieldNodeNumber = source.InfoFieldNodeNumber
        target.InfoCard = source.InfoCard
        target.InfoField = source.InfoField
        target.MaterialValue = source.MaterialValue
        target.Description = source.Description
        target.LocationDescription = source.LocationDescription
        target.BomUsageDescription = source.BomUsageDescription
        ' Numeric and text forms such as BaseQuantity and StringBaseQuantity are copied
        ' independently, with no conversion between them. Target therefore ends up with whatever
        ' pair source held, even if the two disagree.
        target.BaseQuantity = source.BaseQuantity
        target.StringBaseQuantity = source.StringBaseQuantity
        target.Unit = source.Unit
        target.ConversionFactor = source.ConversionFactor
        target.StringConversionFactor = source.StringConversionFactor
        target.ToUnit = source.ToUnit
        target.CalculationFlag = source.CalculationFlag
        target.MinQuantity = source.MinQuantity
        target.StringMinQuantity = source.StringMinQuantity
        target.MaxQuantity = source.MaxQuantity
        target.StringMaxQuantity = source.StringMaxQuantity
        target.PlannedEffectiveDate = source.PlannedEffectiveDate
        target.ConversionQuantity = source.ConversionQuantity
        target.StringConversionQuantity = source.StringConversionQuantity
        target.DefaultLayout = source.DefaultLayout
        target.DefaultLayoutVersion = source.DefaultLayoutVersion
        target.EnableEditing = source.EnableEditing
        target.AllowPlantInitialization = source.AllowPlantInitialization
        target.InitialPlant = source.InitialPlant
        target.GridHeight = source.GridHeight
        target.LogHistory = source.LogHistory
        target.Format = source.Format
        Return target
    End Function
    ''' <summary>
    ''' Creates a new request class from source. Translations and LocalizableProperties are assigned
    ''' directly like the plain values, not passed through another Copy overload.
    ''' </summary>
    Public Shared Function Copy(source As BusinessLayer.Interfaces.Model.RequestClassDTO) As BusinessLayer.Interfaces.Model.RequestClassDTO
        If source Is Nothing Then Return Nothing
        Dim result As New BusinessLayer.Interfaces.Model.RequestClassDTO With
                {
                    .RequestType = source.RequestType,
                    .Description = source.Description,
                    .LogHistory = source.LogHistory,
                    .UNIQUE_ID = source.UNIQUE_ID,
                    .Translations = source.Translations,
                    .LocalizableProperties = source.LocalizableProperties
                }
        Return result
    End Function
    ''' <summary>
    ''' Writes the six request-class values into target and returns target. The counter and null
    ''' checks run first, as in the other source/target overloads, so those cases return Nothing
    ''' before any write.
    ''' </summary>
    Public Shared Function Copy(source As BusinessLayer.Interfaces.Model.RequestClassDTO, target As BusinessLayer.Interfaces.Model.RequestClassDTO, ParamArray counter As Integer()) As BusinessLayer.Interfaces.Model.RequestClassDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        target.RequestType = source.RequestType
        target.Description = source.Description
        target.LogHistory = source.LogHistory
        target.UNIQUE_ID = source.UNIQUE_ID
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties
        Return target
    End Function
End Class
