/*
 * Describes one node of a test plan tree: its descriptions and version, an optional context with
 * up to five keys, and the parameter profile, parameter group, parameter and method it may point
 * to by id, sequence and node. The flags record whether the node is a config child or a
 * definition, whether it is loaded and whether it has children. The enum properties carry the
 * assignment state, the confirmation, the frequency type and the object type.
 */
using System;

namespace RnD.Common.Interfaces
{
    public interface ITestPlanItem
    {
        string ShortDescription { get; set; }
        string Description { get; set; }
        decimal Version { get; set; }
        decimal? Context { get; set; }
        string ContextKey1 { get; set; }
        string ContextKey2 { get; set; }
        string ContextKey3 { get; set; }
        string ContextKey4 { get; set; }
        string ContextKey5 { get; set; }
        string ContextDescription { get; set; }
        decimal? ParameterProfileId { get; set; }
        decimal? ParameterProfileSeq { get; set; }
        decimal? ParameterGroupNode { get; set; }
        decimal? ParameterNode { get; set; }
        decimal? ParameterDefinitionId { get; set; }
        decimal? ParameterDefinitionSeq { get; set; }
        decimal? ParameterDefinitionPosition { get; set; }
        decimal? MethodDefinitionId { get; set; }
        decimal? MethodDefinitionSeq { get; set; }
        decimal? MethodNode { get; set; }

        bool IsConfigChild { get; set; }
        bool Loaded { get; set; }
        bool HasChildren { get; set; }
        bool IsDefinition { get; set; }

        Enums.ThreeState AssignmentState { get; set; }
        Enums.NullableBool ConfirmAssignment { get; set; }
        Enums.FrequencyType FrequencyType { get; set; }
        Enums.ObjectType ObjectType { get; set; }
    }
}
