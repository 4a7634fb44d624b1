/*
 * Holds one Ninject kernel for the whole process, with its bindings loaded from an XML
 * configuration file. Callers get the single instance through Instance(), which builds the kernel
 * on first use. GetFactory then resolves any bound type and passes the request settings as named
 * constructor arguments. Every caller shares the same kernel and the same bindings.
 */
namespace ServiceLocator
{
    using System;

    using Ninject;
    using Ninject.Extensions.Xml;

    using RnD.Common.Enums;
    using RnD.Security;

    public class ServiceLocator
    {
        /// <summary>
        /// This object is used only as the lock that guards the first creation of the instance.
        /// </summary>
        private static readonly Object sSyncRoot = new Object();
        private static ServiceLocator sInstance = null;
        private readonly IKernel mKernel = null;

        private ServiceLocator()
        {
            // Automatic extension loading is turned off, so the XML module is passed to the kernel
            // explicitly so that XML binding files can be read.
            NinjectSettings lSettings = new NinjectSettings
            {
                LoadExtensions = false
            };
            this.mKernel = new StandardKernel(lSettings, new XmlExtensionModule());
            this.mKernel.Load("BusinessLayerIoCSupport/serviceLocatorConfiguration.xml");
        }

        public static ServiceLocator Instance()
        {
            // This is double-checked creation. The outer check skips the lock once the instance
            // exists. The inner check stops two threads that both saw null from building two
            // kernels.
            if (sInstance == null)
            {
                lock (sSyncRoot) // lock thread until job is not done
                {
                    if (sInstance == null)
                    {
                        sInstance = new ServiceLocator();
                    }
                }
            }

            return sInstance;
        }

        /// <summary>
        /// Returns the BOF instance (of the specified type) for the given parameters
        /// </summary>
        public T GetFactory<T>(string aConnectionName, DatabaseAccessMode aDatabaseAccessMode, EventManagerType aEventManagerType = EventManagerType.Default, string aTask = "", string aTaskType = "", Guid aBrowserGuid = new Guid(), NullableBool aUseDataLanguagePref = NullableBool.Nothing, string aDataLanguage = null, string aUserAppLanguagePref = null, RnD.Common.TimeZone.TimeZoneId aClientTimeZoneId = null, bool aIsGsmSession = false, string aSourceConnectionName = null)
        {
            // Ninject matches each argument to the bound type's constructor parameter by name, not
            // by position. So "aTimeZoneId" must match the constructor's parameter name, even
            // though the parameter of this method is called aClientTimeZoneId. Defaults such as
            // the empty Guid, NullableBool.Nothing and nulls are passed on as real values.
            return this.mKernel.Get<T>(new Ninject.Parameters.ConstructorArgument("aConnectionName", aConnectionName),
                                       new Ninject.Parameters.ConstructorArgument("aDatabaseAccessMode", aDatabaseAccessMode),
                                       new Ninject.Parameters.ConstructorArgument("aEventManagerType", aEventManagerType),
                                       new Ninject.Parameters.ConstructorArgument("aTask", aTask),
                                       new Ninject.Parameters.ConstructorArgument("aTaskType", aTaskType),
                                       new Ninject.Parameters.ConstructorArgument("aBrowserGuid", aBrowserGuid),
                                       new Ninject.Parameters.ConstructorArgument("aUseDataLanguagePref", aUseDataLanguagePref),
                                       new Ninject.Parameters.ConstructorArgument("aDataLanguage", aDataLanguage),
                                       new Ninject.Parameters.ConstructorArgument("aUserAppLanguagePref", aUserAppLanguagePref),
                                       new Ninject.Parameters.ConstructorArgument("aTimeZoneId", aClientTimeZoneId),
                                       new Ninject.Parameters.ConstructorArgument("aIsGsmSession", aIsGsmSession),
                                       new Ninject.Parameters.ConstructorArgument("aSourceConnectionName", aSourceConnectionName));
        }
    }
}
