namespace RnD.Common.SubstitutionSyntax
{
    /// <summary>
    /// Marks a class whose public methods are offered as substitution functions
    /// ({Type->Method(...)}).
    /// </summary>
    public interface ISubstitutable
    {
    }
}
