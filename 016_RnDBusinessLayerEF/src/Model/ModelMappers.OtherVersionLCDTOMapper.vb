' Builds AutoMapper maps from entity-model rows to data transfer objects for info fields and
' attributes, registering each one on the shared LCDTOMapper through CreateMap. Each Shared
' function adds one source-to-destination map with explicit ForMember rules and returns the
' IMappingExpression, so a caller can add more rules or just keep the registration. The two
' InfoFieldDTO maps share most of their member rules but differ in which members they name. The
' attribute map is the only one that reads a related object, and it falls back to fixed values
' when that object is Nothing.
#Region "Imports"
Imports AutoMapper
Imports KellermanSoftware.CompareNetObjects
Imports RnD
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF
#End Region ' Imports

Namespace Model
Partial Public Class ModelMappers

#Region "Infofield"

    ''' <summary>
    ''' Maps an RndvScIi row to InfoFieldDTO. Unlike the RndvRqIi map below, it also names IC,
    ''' ICNODE, IIVALUE, MANDATORY and HIDDEN, even where source and destination share a name.
    ''' Because every member here is bound explicitly, renaming a property on either side breaks the
    ''' build instead of leaving a DTO member quietly unfilled.
    ''' </summary>
    Private Shared Function SetInfoField2RndvScIi() As IMappingExpression(Of RndvScIi, InfoFieldDTO)

        ' Each ForMember(Of T) gives the destination member type, and MapFrom picks the source
        ' property. Several rules rename, for example II to ID, IE_VERSION to VERSIONNUMBER, POS_X
        ' and POS_Y to X and Y, DSP_LEN to COLUMNS and DSP_TP to DISPLAY. A row with II = 5 and
        ' DSP_TITLE = "Weight" therefore gives ID = 5 and TITLE = "Weight". If a rule is dropped
        ' where the names differ, that DTO member is not filled by name matching.
        Return LCDTOMapper.CreateMap(Of RndvScIi, InfoFieldDTO)().
            ForMember(Of Nullable(Of Decimal))(Function(aDst) aDst.IC, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.IC)).
            ForMember(Of Nullable(Of Decimal))(Function(aDst) aDst.ICNODE, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.ICNODE)).
            ForMember(Of Nullable(Of Decimal))(Function(aDst) aDst.ID, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.II)).
            ForMember(Of Nullable(Of Decimal))(Function(aDst) aDst.VERSIONNUMBER, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.IE_VERSION)).
            ForMember(Of String)(Function(aDst) aDst.IIVALUE, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.IIVALUE)).
            ForMember(Of Decimal)(Function(aDst) aDst.X, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.POS_X)).
            ForMember(Of Decimal)(Function(aDst) aDst.Y, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.POS_Y)).
            ForMember(Of ThreeState)(Function(aDst) aDst.PROTECTED, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.IS_PROTECTED)).
            ForMember(Of ThreeState)(Function(aDst) aDst.MANDATORY, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.MANDATORY)).
            ForMember(Of ThreeState)(Function(aDst) aDst.HIDDEN, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.HIDDEN)).
            ForMember(Of String)(Function(aDst) aDst.TITLE, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.DSP_TITLE)).
            ForMember(Of Decimal)(Function(aDst) aDst.COLUMNS, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.DSP_LEN)).
            ForMember(Of DisplayType)(Function(aDst) aDst.DISPLAY, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.DSP_TP)).
            ForMember(Of Decimal)(Function(aDst) aDst.ROWS, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.DSP_ROWS)).
            ForMember(Of String)(Function(aDst) aDst.II_CLASS, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.II_CLASS)).
            ForMember(Of NullableBool)(Function(aDst) aDst.LOG_HS, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.LOG_HS)).
            ForMember(Of AllowModify)(Function(aDst) aDst.ALLOW_MODIFY, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.ALLOW_MODIFY)).
            ForMember(Of AccessRight)(Function(aDst) aDst.AR, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.AR)).
            ForMember(Of NullableBool)(Function(aDst) aDst.ACTIVE, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.ACTIVE)).
            ForMember(Of Nullable(Of Decimal))(Function(aDst) aDst.LC, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.LC)).
            ForMember(Of Nullable(Of Decimal))(Function(aDst) aDst.LCVERSION, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.LC_VERSION)).
            ForMember(Of Nullable(Of Decimal))(Function(aDst) aDst.SS, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.SS)).
            ForMember(Of Nullable(Of Decimal))(Function(aDst) aDst.IINODE, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.IINODE))
    End Function

    ''' <summary>
    ''' The renamed sources such as II, IE_VERSION or DSP_TITLE and the display, access and link
    ''' members are named here. The other InfoFieldDTO members are left to AutoMapper's default
    ''' matching by name.
    ''' </summary>
    Private Shared Function SetInfoField2RndvRqIi() As IMappingExpression(Of RndvRqIi, InfoFieldDTO)

        ' These rules match the RndvScIi map in order and target, minus the first two and the
        ' IIVALUE, MANDATORY and HIDDEN rules. Any change to a shared rule, such as the DSP_TP to
        ' DISPLAY conversion, usually has to be made in both maps to keep the two InfoFieldDTO
        ' sources alike.
        Return LCDTOMapper.CreateMap(Of RndvRqIi, InfoFieldDTO)().
            ForMember(Of Nullable(Of Decimal))(Function(aDst) aDst.ID, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.II)).
            ForMember(Of Nullable(Of Decimal))(Function(aDst) aDst.VERSIONNUMBER, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.IE_VERSION)).
            ForMember(Of Decimal)(Function(aDst) aDst.X, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.POS_X)).
            ForMember(Of Decimal)(Function(aDst) aDst.Y, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.POS_Y)).
            ForMember(Of ThreeState)(Function(aDst) aDst.PROTECTED, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.IS_PROTECTED)).
            ForMember(Of String)(Function(aDst) aDst.TITLE, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.DSP_TITLE)).
            ForMember(Of Decimal)(Function(aDst) aDst.COLUMNS, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.DSP_LEN)).
            ForMember(Of DisplayType)(Function(aDst) aDst.DISPLAY, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.DSP_TP)).
            ForMember(Of Decimal)(Function(aDst) aDst.ROWS, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.DSP_ROWS)).
            ForMember(Of String)(Function(aDst) aDst.II_CLASS, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.II_CLASS)).
            ForMember(Of NullableBool)(Function(aDst) aDst.LOG_HS, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.LOG_HS)).
            ForMember(Of AllowModify)(Function(aDst) aDst.ALLOW_MODIFY, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.ALLOW_MODIFY)).
            ForMember(Of AccessRight)(Function(aDst) aDst.AR, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.AR)).
            ForMember(Of NullableBool)(Function(aDst) aDst.ACTIVE, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.ACTIVE)).
            ForMember(Of Nullable(Of Decimal))(Function(aDst) aDst.LC, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.LC)).
            ForMember(Of Nullable(Of Decimal))(Function(aDst) aDst.LCVERSION, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.LC_VERSION)).
            ForMember(Of Nullable(Of Decimal))(Function(aDst) aDst.SS, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.SS)).
            ForMember(Of Nullable(Of Decimal))(Function(aDst) aDst.IINODE, Function(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.IINODE))
    End Function

    ''' <summary>
    ''' Maps an RndvScPgAu link row to AttributeDTO. AU, AU_VERSION and VALUE come from the row
    ''' itself, and the descriptive members come from its related RndvAu object.
    ''' </summary>
    Private Shared Function SetRndvScPgAu2AttributeDTO() As IMappingExpression(Of RndvScPgAu, AttributeDTO)
        ' Every rule that reads RndvAu first checks it for Nothing, so mapping works even when the
        ' related object was not loaded. In that case AttributeValue falls back to the AU number
        ' as text (AU = 12 gives "12", and an AU with no value gives an empty string).
        ' IS_PROTECTED, SINGLE_VALUED and NEW_VAL_ALLOWED fall back to their undefined members,
        ' and STORE_DB falls back to "0". When RndvAu is present, AttributeValue takes its
        ' DESCRIPTION instead. Code that reads these DTOs should therefore treat undefined as
        ' possibly meaning "not loaded" rather than as a stored value.
        Return LCDTOMapper.CreateMap(Of RndvScPgAu, AttributeDTO)().
            ForMember(Of Nullable(Of Decimal))(Function(aDst) aDst.AU, Function(aOpt) aOpt.MapFrom(Function(Src) Src.AU)).
            ForMember(Of Nullable(Of Decimal))(Function(aDst) aDst.AU_VERSION, Function(aOpt) aOpt.MapFrom(Function(Src) Src.AU_VERSION)).
            ForMember(Of String)(Function(aDst) aDst.VALUE, Function(aOpt) aOpt.MapFrom(Function(Src) Src.VALUE)).
            ForMember(Of String)(Function(aDst) aDst.AttributeValue, Function(aOpt) aOpt.MapFrom(Function(Src) If(Src.RndvAu Is Nothing, Src.AU.ToString, Src.RndvAu.DESCRIPTION))).
            ForMember(Of ThreeState)(Function(aDst) aDst.IS_PROTECTED, Function(aOpt) aOpt.MapFrom(Function(Src) If(Src.RndvAu Is Nothing, ThreeState.undefined, Src.RndvAu.IS_PROTECTED))).
            ForMember(Of NullableBool)(Function(aDst) aDst.SINGLE_VALUED, Function(aOpt) aOpt.MapFrom(Function(Src) If(Src.RndvAu Is Nothing, NullableBool.undefined, Src.RndvAu.SINGLE_VALUED))).
            ForMember(Of NullableBool)(Function(aDst) aDst.NEW_VAL_ALLOWED, Function(aOpt) aOpt.MapFrom(Function(Src) If(Src.RndvAu Is Nothing, NullableBool.undefined, Src.RndvAu.NEW_VAL_ALLOWED))).
            ForMember(Of String)(Function(aDst) aDst.STORE_DB, Function(aOpt) aOpt.MapFrom(Function(Src) If(Src.RndvAu Is Nothing, "0", Src.RndvAu.STORE_DB)))

    End Function

#End Region

End Class
End Namespace
