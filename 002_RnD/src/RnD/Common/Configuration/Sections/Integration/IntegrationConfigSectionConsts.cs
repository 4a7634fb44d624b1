/*
 * String constants naming the integration configuration section, its integration user collection
 * and items, and each user's type, username, password and URL.
 */
namespace RnD.Common.Configuration.Sections.Integration
{
  public static class IntegrationConfigSectionConsts
  {
    public const string IntegrationConfigSection = @"integration";
    public const string IntegrationUserCollection = @"integrationusers";
    public const string IntegrationUser = @"integrationuser";
    public const string Type = @"type";
    public const string UserName = @"username";
    public const string Password = @"password";
    public const string Url = @"url";
  }
}
