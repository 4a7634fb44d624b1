<%@ Application Inherits="GenericIntegrationLayer.WebApiApplication" Language="C#" %>
