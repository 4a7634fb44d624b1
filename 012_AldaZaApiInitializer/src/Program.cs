/*
 * Creates a new sample from the type and version of an existing one, then prints the new sample's
 * status. Main builds a Ninject kernel from an XML service configuration and resolves an
 * event-aware business object factory. It loads sample 30001, creates a new sample with the same
 * ST and ST_VERSION plus a list of field filters, and saves. It then wraps the new sample in an
 * API object that shares the factory's session.
 */
using System;
using System.Collections.Generic;
using RnD.API;
using RnD.BusinessLayer.EF.Factory;
using RnD.BusinessLayer.EF.Interfaces;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.BusinessLayer.Interfaces.Model;
using RnD.Common.Enums;
using RnD.Common.TimeZone;
using RnD.Model;
using RnD.Model.EF;
using RnD.Model.Interfaces;
using Ninject;
using Ninject.Parameters;


namespace AldaZa.ApiInitializer
{
    class Program
    {
        public static void Main(string[] args)
        {
            int  samId = 30001;
            string connectionName = "OpcenterLorriVio";
            // Automatic extension loading is turned off, so the XML module is passed in by hand;
            // without it the .xml configuration loaded next could not be read.
            var kernel = new StandardKernel(new NinjectSettings { LoadExtensions = false }, new Ninject.Extensions.Xml.XmlExtensionModule());

            // The path is built from the executable's base directory, so the configuration must
            // sit in a BusinessLayerIoCSupport folder beside the program.
            kernel.Load(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BusinessLayerIoCSupport", "serviceLocatorConfiguration.xml"));

            // Ninject matches each ConstructorArgument to a constructor parameter by name, so
            // these names must match the bound factory type's constructor exactly.
            var businessObjectFactory = kernel.Get<IEventAwareObjectFactory>(
                new ConstructorArgument("aConnectionName", connectionName),
                new ConstructorArgument("aDatabaseAccessMode", DatabaseAccessMode.InMove),
                new ConstructorArgument("aEventManagerType", EventManagerType.DesignTimeDesigner),
                new ConstructorArgument("aTask", ""),
                new ConstructorArgument("aTaskType", "scCreate"),
                new ConstructorArgument("aBrowserGuid", new Guid()),
                new ConstructorArgument("aUseDataLanguagePref", NullableBool.Undefined),
                new ConstructorArgument("aDataLanguage", null),
                new ConstructorArgument("aUserAppLanguagePref", null),
                new ConstructorArgument("aTimeZoneId", null),
                new ConstructorArgument("aIsGsmSession", false),
                new ConstructorArgument("aSourceConnectionName", null));

            // Each filter pairs a field key with a Contains operator and a value; the whole list
            // goes to Create as its third argument.
            var filterList = new List<TaskFilterDTO>
            {
                new TaskFilterDTO { Field = "ACTIVE@RndvSt", Operator = "Contains", Value = "1" },
                new TaskFilterDTO { Field = "DESCRIPTION@RndvSt", Operator = "Contains", Value = "PELNOLIO АВАНГАРД ЭКСТРА 10W-40" },
                new TaskFilterDTO { Field = "1000000@RndvStLo", Operator = "Contains", Value = "Perm" },
                new TaskFilterDTO { Field = "21@RndvStAu", Operator = "Contains", Value = "ПК - Приёмочный контроль" },
                new TaskFilterDTO { Field = "SHORT_DESC@RndvSt", Operator = "Contains", Value = "FP7662-AC" },
                new TaskFilterDTO { Field = "43@RndvStAu", Operator = "Contains", Value = "Канистра 5л" }
            };

            // The existing sample supplies only the ST and ST_VERSION passed to Create below.
            var sample = businessObjectFactory.Sample.GetSample(samId);


            Console.WriteLine("Creating sample...");
            // Создаем пробу
            var newSample = businessObjectFactory.Sample.Create(
                sample.ST,
                sample.ST_VERSION,
                filterList,
                null,
                null);
            businessObjectFactory.SaveChanges(null, true);

            // The cast throws InvalidCastException if the factory session is not an
            // ISession<RnDConnection>.
            var newApi = new API(new BusinessObjectFactory((ISession<RnDConnection>)businessObjectFactory.FactorySession));
            var newSampleWrapper = new Sample(newSample, newApi);
            Console.WriteLine(newSampleWrapper.Status);
            // Disposal comes after the wrapper is used, because the API was built on this
            // factory's session.
            businessObjectFactory.Dispose();
        }

        /// <summary>
        /// Calls EvaluateLifecycle up to six times and stops at the first call that does not throw.
        /// If all six attempts fail, it returns without reporting anything.
        /// </summary>
        private static void tryUpdateEventManager(API api, ICustomizationObjectWithLifeCycle newSample)
        {
            int MAX_TIMES = 6;
            for (int i = 0; i < MAX_TIMES; i++)
            {
                try
                {
                    api.EvaluateLifecycle(newSample);
                    break;
                }
                catch (Exception)
                {
                    // Any exception is swallowed and the loop moves to the next attempt.
                    continue;
                }
            }
        }
    }
}
