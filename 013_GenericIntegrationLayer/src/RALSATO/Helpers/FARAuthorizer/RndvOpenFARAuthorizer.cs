using System.Net.Http;
using Ninject;
using RnD.Security;
using RnD.Model.EF;
using System.Web.Http;
using RnD.BusinessLayer.Interfaces.Factory;

namespace RALSATO.Helpers.FARAuthorizer
{
  public interface IFarAuthorizer
  {
    /// <summary>
    /// Returns true when the caller may use this module's endpoints.
    /// </summary>
    bool IsAuthorized(IBusinessObjectFactory bof);
  }

  public interface ILicenseChecker
    {
    /// <summary>
    /// Licence grant and message are checked separately for the same factory.
    /// </summary>
    bool IsLicenseGranted(IBusinessObjectFactory bof);
    string GetUserLicenseMessage(IBusinessObjectFactory bof);
    }   

  /// <summary>
  /// What the entity controllers ask of an authorizer: access rights and the user's licence.
  /// </summary>
  public interface IAuthorizer : IFarAuthorizer, ILicenseChecker
  {
  }
}
