namespace RnD.Security;

/// <summary>
/// Flags of a local Windows account's UserFlags property (the ADS_USER_FLAG values).
/// </summary>
[System.Flags]
public enum UserFlags
{
  /// <summary>The account is disabled (ADS_UF_ACCOUNTDISABLE).</summary>
  Disabled = 0x0002
}
