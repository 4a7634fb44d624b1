/*
 * Supplies business object factories for incoming requests. Create demands a live HttpContext and
 * goes through FactoryCache, passing it a delegate that reads the connection, event manager and
 * language settings for the request. CreateTransactional takes those settings directly and
 * bypasses both the context check and the cache; the batch handler uses it for change sets. Both
 * paths ask the ServiceLocator for a factory in ReadWrite mode with the same fixed arguments.
 */
namespace GenericIntegrationLayer.Helpers
{
    using System;
    using System.Net.Http;
    using System.Web;
    using GenericIntegrationLayer.Helpers.Cache;
    using global::ServiceLocator;
    using RnD.BusinessLayer.Interfaces.Factory;
    using RnD.Common.Enums;

    public abstract class BusinessObjectFactoryCreator
    {
        private static IEventAwareObjectFactory GetFactoryObjectUsingRequest(HttpRequestMessage request)
        {
            // The connection name is resolved first, so an invalid connection throws before the
            // data language is ever checked.
            string connectionString = BusinessObjectFactoryConfigurationProvider.GetConnectionStringName(request);
            EventManagerType eventManagerType = BusinessObjectFactoryConfigurationProvider.GetEventManagerType(request);
            string dataLanguage = BusinessObjectFactoryConfigurationProvider.GetDataLanguage(request);

            return GetFactoryObject(connectionString, eventManagerType, dataLanguage);
        }

        private static IEventAwareObjectFactory GetFactoryObject(string connectionString, EventManagerType eventManagerType, string dataLanguage)
        {
            var result = ServiceLocator.Instance().GetFactory<IEventAwareObjectFactory>(connectionString, DatabaseAccessMode.ReadWrite
              , eventManagerType, "", "scCreate", Guid.Empty, NullableBool.Undefined, dataLanguage, null, null, false);

            return result;
        }

        private static ITransactionalObjectFactory GetTransactionalFactoryObject(string connectionString, EventManagerType eventManagerType, string dataLanguage)
        {
            var result = ServiceLocator.Instance().GetFactory<ITransactionalObjectFactory>(connectionString, DatabaseAccessMode.ReadWrite
              , eventManagerType, "", "scCreate", Guid.Empty, NullableBool.Undefined, dataLanguage, null, null, false);

            return result;
        }

        public static IEventAwareObjectFactory Create(HttpRequestMessage request)
        {
            if (HttpContext.Current == null)
            { 
                throw new InvalidOperationException("No HttpContext");
            }

            // GetFactoryObjectUsingRequest is passed as a delegate, so FactoryCache decides
            // whether a new factory is built for this request.
            return FactoryCache.AddToCacheIfNeeded(request, GetFactoryObjectUsingRequest);
        }

        public static ITransactionalObjectFactory CreateTransactional(string connectionString, EventManagerType eventManagerType, string dataLanguage)
        {
            return GetTransactionalFactoryObject(connectionString, eventManagerType, dataLanguage);
        }
    }
}
