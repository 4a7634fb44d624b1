' Passes an integration response object to a notify command.
Imports RnD.Common.Model

Namespace API.Procedures

  ''' <summary>
  ''' The flag is False, so code using this interface still builds, with a warning rather than an
  ''' error.
  ''' </summary>
  <Obsolete("This interface is obsolete and will be removed in the next version. Use the  API.Procedures.IEXFNProcedures instead.", False)>
  Public Interface IUAFProcedures

    Sub NotifyCommand(ByVal aIntegResponseObj As IntegrationResponseObject)

  End Interface
End Namespace
