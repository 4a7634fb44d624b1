/*
 * String constants naming the glossarySync configuration section, its connections collection and
 * connection items, its target connections, and the displayed, effective and license server name
 * settings.
 */
namespace RnD.Common.Configuration.Sections.GlossarySync
{
  public static class GlossarySyncConfigSectionConsts
  {
    public const string GlossarySyncConfigSection = @"glossarySync";
    public const string ConnectionsCollection = @"connections";
    public const string Connection = @"connection";
    public const string TargetConnections = @"targetConnections";
    public const string TargetConnection = @"targetConnection";
    public const string DisplayedConnectionStringName = @"displayed";
    public const string EffectiveConnectionStringName = @"effective";
    public const string LicenseServerStringName = @"licenseServerName";
  }
}
