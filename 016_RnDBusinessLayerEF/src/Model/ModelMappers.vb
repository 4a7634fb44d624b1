' Builds one process-wide AutoMapper configuration for the business layer. Initialize creates the
' single ModelMappers instance under a lock. Its private constructor passes the static Mapper a
' callback that registers every map in Mapping, and ColumnsOnly trims the entity-to-entity maps to
' plain columns. Initialize must run before any code uses the static Mapper. Later calls return
' the existing instance and do not configure the Mapper again.
Option Strict On
Option Explicit On

Imports AutoMapper
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Security

Imports dto = RnD.BusinessLayer.Interfaces.Model
Imports ef = RnD.Model.EF
Imports app = RnD.Common.Enums


Namespace Model

    Partial Public Class ModelMappers


        ''' <summary>
        ''' Set once by Initialize, so the constructor, and with it the Mapper configuration, runs
        ''' at most once through that path.
        ''' </summary>
        Private Shared mInstance As ModelMappers
        Private Shared ReadOnly _Lock As New Object

        Public Shared Function Initialize() As ModelMappers
            ' The lock makes the check and the creation one step, so two threads calling at the
            ' same time cannot both build an instance.
            SyncLock _Lock
                If mInstance Is Nothing Then
                    mInstance = New ModelMappers
                End If
                ' Assigning to the function name sets the return value, which is the same instance
                ' on every call.
                Initialize = mInstance
            End SyncLock
        End Function


        Private Sub New()

            ' The configuration runs inside the constructor, so it is tied to the single instance
            ' that Initialize creates.
            Mapper.Initialize(Sub(cfg)

                                  Mapping(cfg)

                              End Sub)

        End Sub

        ''' <summary>
        ''' The maps the code runs through the static Mapper: header DTOs onto full DTOs (members
        ''' matched by name), a document onto its header, the request template sample type
        ''' copy, a sample parameter group attribute onto an AttributeDTO, and the archive
        ''' copies of sample parameter rows, which take the row's columns only.
        ''' </summary>
        Private Shared Sub Mapping(ByVal cfg As IMapperConfigurationExpression)
            ' These maps copy the members whose names match; members that exist only on the full
            ' DTO keep their default values.
            cfg.CreateMap(Of SampleHeaderDTO, SampleFullDTO)()
            cfg.CreateMap(Of RequestHeaderDTO, RequestFullDTO)()
            cfg.CreateMap(Of Global.RnD.BusinessLayer.Interfaces.Belmebex.Model.SpecificationHeaderDTO, Global.RnD.BusinessLayer.Interfaces.Belmebex.Model.SpecificationFullDTO)()
            cfg.CreateMap(Of ParameterGroupHeaderDTO, ParameterGroupFullDTO)()
            cfg.CreateMap(Of WorkspaceHeaderDTO, WorkspaceFullDTO)()
            cfg.CreateMap(Of WorksheetTypeHeaderDTO, WorksheetTypeFullDTO)()
            cfg.CreateMap(Of WorkflowTemplateHeaderDTO, WorkflowTemplateFullDTO)()
            cfg.CreateMap(Of WorkflowHeaderDTO, WorkflowFullDTO)()
            cfg.CreateMap(Of SchedulerHeaderDTO, SchedulerFullDTO)()
            cfg.CreateMap(Of PlateTypeHeaderDTO, PlateTypeFullDTO)()
            cfg.CreateMap(Of ParameterProfileHeaderDTO, ParameterProfileFullDTO)()
            cfg.CreateMap(Of ParameterDefinitionHeaderDTO, ParameterDefinitionFullDTO)()
            cfg.CreateMap(Of MethodDefinitionHeaderDTO, MethodDefinitionFullDTO)()
            cfg.CreateMap(Of InfoCardHeaderDTO, InfoCardFullDTO)()
            cfg.CreateMap(Of EquipmentHeaderDTO, EquipmentFullDTO)()
            cfg.CreateMap(Of CompetenceHeaderDTO, CompetenceFullDTO)()
            ' This map runs from full to header, so it narrows a document to its header members.
            cfg.CreateMap(Of DocumentDTO, DocumentHeaderDTO)()
            ' Source and destination are the same type, so this gives a column-only copy of a
            ' RndvRtSt row.
            ColumnsOnly(cfg.CreateMap(Of RndvRtSt, RndvRtSt)())
            ColumnsOnly(cfg.CreateMap(Of RndvScPa, RndvRScPa)())
            ColumnsOnly(cfg.CreateMap(Of RndvScPaSpa, RndvRScPaSpa)())
            ColumnsOnly(cfg.CreateMap(Of RndvScPaSpb, RndvRScPaSpb)())
            ColumnsOnly(cfg.CreateMap(Of RndvScPaSpc, RndvRScPaSpc)())
            ' The source column names differ from the DTO names, so each member is paired by hand:
            ' AU feeds ID and AUSEQ feeds Sequence, for example.
            cfg.CreateMap(Of RndvScPgAu, AttributeDTO)().
                ForMember(Function(aDst) aDst.ParentId, Sub(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.SC)).
                ForMember(Function(aDst) aDst.ParameterGroup, Sub(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.PG)).
                ForMember(Function(aDst) aDst.ParameterGroupNode, Sub(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.PGNODE)).
                ForMember(Function(aDst) aDst.ID, Sub(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.AU)).
                ForMember(Function(aDst) aDst.ObjectVersion, Sub(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.AU_VERSION)).
                ForMember(Function(aDst) aDst.Value, Sub(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.VALUE)).
                ForMember(Function(aDst) aDst.Sequence, Sub(aOpt) aOpt.MapFrom(Function(aSrc) aSrc.AUSEQ))
        End Sub

        ''' <summary>
        ''' Entity copies take the scalar columns only; navigation properties stay unset, so the copy
        ''' is not attached to the source's related rows.
        ''' </summary>
        Private Shared Sub ColumnsOnly(Of TSource, TDestination)(ByVal aMap As IMappingExpression(Of TSource, TDestination))
            aMap.ForAllMembers(Sub(aOpt)
                                   ' The null-conditional leaves lType as Nothing when there is no
                                   ' destination member, and such members are left mapped.
                                   Dim lType = CType(aOpt.DestinationMember, Reflection.PropertyInfo)?.PropertyType
                                   ' Value types are kept, including nullable types such as
                                   ' Nullable(Of Date), and so are String and Byte(). Any other
                                   ' member type, such as a related entity or a collection, is
                                   ' ignored.
                                   If lType IsNot Nothing AndAlso Not (lType.IsValueType OrElse lType Is GetType(String) OrElse lType Is GetType(Byte())) Then aOpt.Ignore()
                               End Sub)
        End Sub

    End Class

End Namespace
