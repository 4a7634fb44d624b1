/*
 * Maps a list of integration user entries and lets callers fetch one entry by its type. Each entry
 * has username, password, type and url attributes.
 */
using System.Configuration;

namespace RnD.Common.Configuration.Sections.Integration
{

  #region Nested type: IntegrationUserElement

  /// <summary>
  /// No attribute here is marked required or as a key, so any of them may be left out without a
  /// load error.
  /// </summary>
  public class IntegrationUserElement : ConfigurationElement
  {
    [ConfigurationProperty("username")]
    public string Username
    {
        get { return (string)this["username"]; }
        set { this["username"] = value; }
    }

    [ConfigurationProperty("password")]
    public string Password
    {
        get { return (string)this["password"]; }
        set { this["password"] = value; }
    }

    [ConfigurationProperty("type")]
    public string Type
    {
        get { return (string)this["type"]; }
        set { this["type"] = value; }
    }

    [ConfigurationProperty("url")]
    public string Url
    {
        get { return (string)this["url"]; }
        set { this["url"] = value; }
    }
  }
  #endregion

  #region Nested type: IntegrationUsersCollection
  public class IntegrationUsersCollection : ConfigurationElementCollection
  {
    protected override ConfigurationElement CreateNewElement()
    {
        return new IntegrationUserElement();
    }

    /// <summary>
    /// Type serves as the key even without IsKey, so the indexer below finds a user by that
    /// attribute.
    /// </summary>
    protected override object GetElementKey(ConfigurationElement element)
    {
        return ((IntegrationUserElement)element).Type;
    }

    /// <summary>
    /// Each item appears in the configuration as an integrationuser element.
    /// </summary>
    protected override string ElementName => "integrationuser";

    public override ConfigurationElementCollectionType CollectionType => ConfigurationElementCollectionType.BasicMap;

    /// <summary>
    /// Returns null when no entry has the given type.
    /// </summary>
    public new IntegrationUserElement this[string aType] => (IntegrationUserElement)BaseGet(aType);
  }
  #endregion

  #region Nested type: IntegrationConfigSection

  public class IntegrationConfigSection : ConfigurationElement
  {
    [ConfigurationProperty("integrationusers", IsDefaultCollection = true)]
    public IntegrationUsersCollection IntegrationUsers => ((IntegrationUsersCollection)(this["integrationusers"]));
  }
    #endregion
}
