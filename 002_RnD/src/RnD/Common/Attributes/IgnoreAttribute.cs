namespace RnD.Common.Attributes
{
  /// <summary>
  /// Marks an entity property (the audit bookkeeping: WHAT_DESCRIPTION, TR_SEQ, EV_SEQ,
  /// EnableHistory) that is not one of the entity's own values.
  /// </summary>
  [System.AttributeUsage(System.AttributeTargets.Property)]
  public class IgnoreAttribute : System.Attribute
  {
  }
}
