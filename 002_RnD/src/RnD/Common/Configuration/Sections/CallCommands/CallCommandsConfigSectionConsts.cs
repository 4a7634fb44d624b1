/*
 * String constants naming the callCommands configuration section and its entries: command, type,
 * authorization, token, EXFN instance URL and IP, username, password, auth server URL, request
 * payload, and retry count and interval. DefaultCommandType is the only one not written in
 * lowercase.
 */
namespace RnD.Common.Configuration.Sections.CallCommands
{
  public static class CallCommandsConfigSectionConsts
  {
    public const string Authorization = @"authorization";
    public const string CallCommandsConfigSection = @"callCommands";
    public const string Command = @"command";
    public const string Token = @"token";
    public const string EXFNInstanceUrl = @"exfnInstanceUrl";
    public const string EXFNInstanceIp = @"exfnInstanceIp";
    public const string Username = @"username";
    public const string Password = @"password";
    public const string AuthServerUrl = @"authServerUrl";
    public const string ServerRequestPayload = @"serverRequestPayload";
    public const string Type = @"type";
    public const string DefaultCommandType = @"Default";
    public const string Retries = @"retries";
    public const string RetryEveryMinutes = @"retryEveryMinutes";
  }
}
