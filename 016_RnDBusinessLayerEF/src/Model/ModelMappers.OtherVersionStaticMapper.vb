' Registers AutoMapper maps between the entity types and the DTOs through the static Mapper, so it
' must run before any Mapper.Map call for these pairs. Attributes are mapped both ways. The
' DTO-to-entity map carries only identity, version and value. The entity-to-DTO map also pulls
' descriptive settings from the related RndvAu record. Info fields are mapped only from entity to
' DTO.
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Model
Imports AutoMapper
Imports RnD.Common.Enums

Namespace Model
Partial Public Class ModelMappers

#Region "Mapping definitions"
    ''' <summary>
    ''' Defines mapping between DBs and DTOs - attributes, info fields, stateInfoFields.
    ''' </summary>
    Private Sub DefineMappings_Classes()

        ' Only Id, Version and Value are mapped explicitly; other entity members are left to
        ' AutoMapper's same-name convention. Mapping a DTO to an entity and back therefore takes
        ' Name, IsProtected and the other descriptive fields from the entity's RndvAu again, not
        ' from the DTO.
        Mapper.CreateMap(Of AttributeDTO, RndvRqAu)() _
            .ForMember(Function(aOpt) aOpt.AU, _
            Sub(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.Id)) _
            .ForMember(Function(aOpt) aOpt.AU_VERSION, _
            Sub(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.Version)) _
            .ForMember(Function(aOpt) aOpt.VALUE, _
            Sub(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.Value))
        ' Each descriptive field reads RndvAu and falls back to a fixed default when it is
        ' Nothing: Name becomes AU.ToString(), IsProtected Undefined, IsMultivalued True,
        ' IsNewValAllowed False, IsReadonly "0", ValueListType None, RunMode "H", and Service and
        ' CfValue Nothing. IsMultivalued inverts SINGLE_VALUED, so True gives False and False
        ' gives True, while any other value passes through unchanged. AuSeq is copied straight.
        Mapper.CreateMap(Of RndvRqAu, AttributeDTO)() _
            .ForMember(Function(aOpt) aOpt.Id, _
            Sub(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.AU)) _
            .ForMember(Function(aOpt) aOpt.Version, _
            Sub(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.AU_VERSION)) _
            .ForMember(Function(aOpt) aOpt.Value, _
            Sub(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.VALUE)) _
            .ForMember(Function(aOpt) aOpt.Name, _
            Sub(aOpt) aOpt.MapFrom(Function(aSrc) If(aSrc.RndvAu Is Nothing, aSrc.AU.ToString(), aSrc.RndvAu.DESCRIPTION))) _
            .ForMember(Function(aOpt) aOpt.IsProtected, _
            Sub(aOpt) aOpt.MapFrom(Function(aSrc) If(aSrc.RndvAu Is Nothing, ThreeState.Undefined, aSrc.RndvAu.IS_PROTECTED))) _
            .ForMember(Function(aOpt) aOpt.IsMultivalued, _
            Sub(aOpt) aOpt.MapFrom(Function(aSrc) If(aSrc.RndvAu Is Nothing, NullableBool.True, If(aSrc.RndvAu.SINGLE_VALUED = NullableBool.True, NullableBool.False, If(aSrc.RndvAu.SINGLE_VALUED = NullableBool.False, NullableBool.True, aSrc.RndvAu.SINGLE_VALUED))))) _
            .ForMember(Function(aOpt) aOpt.IsNewValAllowed, _
            Sub(aOpt) aOpt.MapFrom(Function(aSrc) If(aSrc.RndvAu Is Nothing, NullableBool.False, aSrc.RndvAu.NEW_VAL_ALLOWED))) _
            .ForMember(Function(aOpt) aOpt.IsReadonly, _
            Sub(aOpt) aOpt.MapFrom(Function(aSrc) If(aSrc.RndvAu Is Nothing, "0", aSrc.RndvAu.STORE_DB))) _
            .ForMember(Function(aOpt) aOpt.ValueListType, _
            Sub(aOpt) aOpt.MapFrom(Function(aSrc) If(aSrc.RndvAu Is Nothing, ValueListType.None, aSrc.RndvAu.VALUE_LIST_TP))) _
            .ForMember(Function(aOpt) aOpt.RunMode, _
            Sub(aOpt) aOpt.MapFrom(Function(aSrc) If(aSrc.RndvAu Is Nothing, "H", aSrc.RndvAu.RUN_MODE))) _
            .ForMember(Function(aOpt) aOpt.Service, _
            Sub(aOpt) aOpt.MapFrom(Function(aSrc) If(aSrc.RndvAu Is Nothing, Nothing, aSrc.RndvAu.SERVICE))) _
            .ForMember(Function(aOpt) aOpt.CfValue, _
            Sub(aOpt) aOpt.MapFrom(Function(aSrc) If(aSrc.RndvAu Is Nothing, Nothing, aSrc.RndvAu.CF_VALUE))) _
            .ForMember(Function(aOpt) aOpt.AuSeq, _
            Sub(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.AUSEQ))

        ' Only the entity-to-DTO direction is registered here. Every member is copied directly
        ' with no null checks, because all the sources are columns of RndvRqIi itself, not of a
        ' related record. IC becomes Id and II becomes InfopoolId, and the DSP_ columns supply the
        ' display Title, Length and EditorType.
        Mapper.CreateMap(Of RndvRqIi, InfoFieldDTO)() _
            .ForMember(Function(aOpt) aOpt.Id, _
            Sub(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.IC)) _
            .ForMember(Function(aOpt) aOpt.NodeId, _
            Sub(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.ICNODE)) _
            .ForMember(Function(aOpt) aOpt.InfopoolId, _
            Sub(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.II)) _
            .ForMember(Function(aOpt) aOpt.Version, _
            Sub(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.IE_VERSION)) _
            .ForMember(Function(aOpt) aOpt.Value, _
            Sub(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.IIVALUE)) _
            .ForMember(Function(aOpt) aOpt.X, _
            Sub(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.POS_X)) _
            .ForMember(Function(aOpt) aOpt.Y, _
            Sub(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.POS_Y)) _
            .ForMember(Function(aOpt) aOpt.IsProtected, _
            Sub(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.IS_PROTECTED)) _
            .ForMember(Function(aOpt) aOpt.IsMandatory, _
            Sub(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.MANDATORY)) _
            .ForMember(Function(aOpt) aOpt.IsHidden, _
            Sub(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.HIDDEN)) _
            .ForMember(Function(aOpt) aOpt.Title, _
            Sub(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.DSP_TITLE)) _
            .ForMember(Function(aOpt) aOpt.Length, _
            Sub(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.DSP_LEN)) _
            .ForMember(Function(aOpt) aOpt.EditorType, _
            Sub(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.DSP_TP))

    End Sub
#End Region

End Class
End Namespace
