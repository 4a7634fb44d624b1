/*
 * PostSharp method-boundary aspect that writes an entry line and an exit line for a method to the
 * "AdvancedLog" logger, but only when advanced logging is switched on. The entry line logs each
 * argument by parameter name. A value is added as JSON only when CheckEntity or CheckType accepts
 * the argument's runtime type. The JSON uses shared settings that hide some members through
 * ShouldSerializeContractResolver and ignore reference loops. The logger and the settings are
 * static and are created on first use.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Text;
using Newtonsoft.Json;
using Newtonsoft.Json.Serialization;
using PostSharp.Aspects;
using PostSharp.Extensibility;
using LorriVio.Logger;
using RnD.Common.Interfaces;
using RnD.Common.TimeZone;

namespace RnD.Common.Attributes
{
  [Serializable]
  public class CustomLoggingAttribute : OnMethodBoundaryAspect
  {
    /// <summary>
    /// CheckType accepts instances of these types and of any subclass or implementer.
    /// </summary>
    private static List<Type> types = new List<Type>
                                      {
                                        typeof(String),
                                        typeof(Decimal),
                                        typeof(IBaseDTO),
                                        typeof(IBaseStub),
                                        typeof(TimeZoneId),
                                        typeof(Guid)
                                      };

    private static ILog _loggerInstance;

    private static ILog LoggerInstance
    {
      get { return _loggerInstance ?? (_loggerInstance = LogManager.GetLogger(@"AdvancedLog")); }
    }

    public override void OnEntry(MethodExecutionArgs args)
    {
      // A null answer counts as off, so nothing is built or written.
      if (!(LogManager.IsAdvancedLoggingTurnedOn() ?? false))
      {
        return;
      }

      var sb = new StringBuilder();
      var paramCount = args.Arguments.Count;
      sb.Append(args.Method.ReflectedType.ToString() + @" - Entering function: " + args.Method.Name + @"(");
      for (var i = 0; i < paramCount; i++)
      {
        // A failure while naming or serializing one parameter is swallowed. The separator is still
        // appended and the remaining parameters are still logged, so the failed one shows only
        // what was written before the error.
        try
        {
          sb.Append(args.Method.GetParameters()[i].Name);
          if (args.Arguments[i] == null)
          {
            sb.Append(@":=null");
          }
          else
          {
            // Arguments of any other type are logged by name only. Example: Save(string name,
            // Widget w) with an unaccepted Widget gives "... - Entering function:
            // Save(name:="abc"; w)".
            Type type = args.Arguments[i].GetType();
            //check if is a know type or anonymus, detail serialization shoul be done
            if (CheckEntity(type) || CheckType(type))
            {
              sb.Append(@":=").Append(JsonConvert.SerializeObject(args.Arguments[i], SerializerSettings));
            }
          }
        }
        catch
        {
        }

        if (i < paramCount - 1)
        {
          sb.Append(@"; ");
        }
      }
      sb.Append(@")");
      LoggerInstance.Info(sb.ToString());
    }

    public bool CheckType(Type type)
    {
      if (type == null)
      {
        return false;
      }

      // Anonymous types are recognized only by their type name.
      if (type.IsEnum || type.IsPrimitive || type.Name.Contains(@"AnonymousType"))
      {
        return true;
      }

      foreach (var t in types)
      {
        if (t.IsAssignableFrom(type))
        {
          return true;
        }
      }
      // A type in either of the two model namespaces is accepted without further checks.
      var ns = type.Namespace;
      //serialisation of list can loop as well. Therefore it seems reasonable to handle those here as well. 
      if (ns.Equals(@"RnD.BusinessLayer.Interfaces.Model") || ns.Equals(@"RnD.Common.Model"))
      {
        return true;
      }

      // to make outputs smaller additional classes can be included by checking the namespace and property Type
      if (typeof(IEnumerable).IsAssignableFrom(type))
      {
        // A collection is judged by its first generic argument, checked recursively, so
        // List<decimal> passes. Arrays and non-generic collections yield null here and are
        // rejected. String never reaches this point because the list above accepts it first.
        return CheckType(type.GetGenericArguments().FirstOrDefault());
      }
      return false;
    }

    /// <summary>
    /// Accepts IEntity implementers and generic collections whose first type argument is accepted,
    /// recursively; a null type or a non-generic collection gives false.
    /// </summary>
    public bool CheckEntity(Type type)
    {
      return typeof(IEntity).IsAssignableFrom(type) || (typeof(IEnumerable).IsAssignableFrom(type) && CheckEntity(type.GetGenericArguments().FirstOrDefault()));
    }

    /// <summary>
    /// PostSharp runs OnExit whether the method returned or threw; the line carries no return
    /// value.
    /// </summary>
    public override void OnExit(MethodExecutionArgs args)
    {
      if (LogManager.IsAdvancedLoggingTurnedOn() ?? false)
      {
        LoggerInstance.Info(args.Method.ReflectedType.ToString() + @" - Exiting function: " + args.Method.Name);
      }
    }

    private static JsonSerializerSettings settings = null;

    /// <summary>
    /// Built once on first use and then shared by every logged call.
    /// </summary>
    private static JsonSerializerSettings SerializerSettings
    {
      get
      {
        if (settings == null)
        {
          settings = new JsonSerializerSettings();
          var resolver = new ShouldSerializeContractResolver();

          settings.ContractResolver = resolver;
          //Stubs can loop with each other, default for ReferenceLoopHandling is Error.
          settings.ReferenceLoopHandling = ReferenceLoopHandling.Ignore;
        }
        return settings;
      }
    }
  }
}
