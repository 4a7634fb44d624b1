/*
 * License kinds, with None first as 0; the last three members are named after combinations of
 * earlier ones.
 */
namespace RnD.Common.Enums
{
    public enum LicenseType
    {
        None,
        Reporting,
        Charts,
        EquipmentMgmt,
        QualityMgmt,
        SpecificationMgmt,
        Scc,
        QualityOrQualityTask,
        QualityOrSpec,
        QualityOrSpecOrEquipment
    }
}
