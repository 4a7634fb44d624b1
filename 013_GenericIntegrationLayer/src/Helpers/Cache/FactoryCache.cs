/*
 * Keeps one IEventAwareObjectFactory per HTTP request in HttpContext.Current.Items under a single
 * fixed key. AddToCacheIfNeeded returns the stored factory, or builds one with the caller's
 * delegate when none is stored or the stored one is disposed. ForceAddToCache replaces any stored
 * factory and disposes the old one first. Every member reads HttpContext.Current directly, so
 * calls need a live request context.
 */
namespace GenericIntegrationLayer.Helpers.Cache
{
    using System;
    using System.Net.Http;
    using System.Web;
    using RnD.BusinessLayer.Interfaces.Factory;

    public class FactoryCache
    {
        private static readonly string BOF_NAME = "BusinessObjectFactory";

        public static void AddFactoryToContextCache(IEventAwareObjectFactory factory)
        {
            // Items.Add throws if the key is already present, so callers must remove any stored
            // factory before calling this, as both public paths below do.
            HttpContext.Current.Items.Add(BOF_NAME, factory);
        }

        public static IEventAwareObjectFactory AddToCacheIfNeeded(HttpRequestMessage request, Func<HttpRequestMessage, IEventAwareObjectFactory> createFactoryFunction)
        {
            IEventAwareObjectFactory bof = null;

            if (IsCached())
            {
                bof = GetFactoryFromContextCache();

                //Check if factory is disposed.
                //If so clear and add new instance.
                if (bof.IsDisposed)
                {
                    // The disposed factory is only dropped from Items, because there is nothing
                    // left to dispose.
                    RemoveFactoryFromCache();
                    bof = createFactoryFunction(request);
                    AddFactoryToContextCache(bof);
                }
            }
            else
            {
                bof = createFactoryFunction(request);
                AddFactoryToContextCache(bof);
            }

            return bof;
        }

        public static void ForceAddToCache(IEventAwareObjectFactory factory)
        {
            if (IsCached())
            {
                IEventAwareObjectFactory bof = RemoveFactoryFromCache();
                // DisposeFactory skips Dispose when the old factory is already disposed, so
                // replacing a disposed entry does not dispose it twice.
                DisposeFactory(bof);
            }

            AddFactoryToContextCache(factory);
        }

        private static void DisposeFactory(IEventAwareObjectFactory bof)
        {
            if (!bof.IsDisposed)
            {
                bof.Dispose();
            }
        }

        private static bool IsCached()
        {
            return HttpContext.Current.Items.Contains(BOF_NAME);
        }

        private static IEventAwareObjectFactory RemoveFactoryFromCache()
        {
            IEventAwareObjectFactory fact = GetFactoryFromContextCache();

            HttpContext.Current.Items.Remove(BOF_NAME);
            return fact;
        }

        private static IEventAwareObjectFactory GetFactoryFromContextCache()
        {
            return (IEventAwareObjectFactory)HttpContext.Current.Items[BOF_NAME];
        }
    }
}
