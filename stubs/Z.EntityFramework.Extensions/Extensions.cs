// Stand-in for the Z.EntityFramework.Extensions package (not served): the batch and bulk saves
// hand on to Entity Framework's own SaveChanges; the licence manager validates nothing and
// unlocks nothing.
using System.Data.Entity;
using System.Data.Entity.Core.Objects;

namespace Z.EntityFramework.Extensions
{
    public static class DbContextExtensions
    {
        /// <summary>Saves the pending changes of the context (EF's SaveChanges).</summary>
        public static void BatchSaveChanges(this DbContext context)
        {
            context.SaveChanges();
        }

        /// <summary>Saves the pending changes of the context (EF's SaveChanges).</summary>
        public static void BulkSaveChanges(this DbContext context)
        {
            context.SaveChanges();
        }

        /// <summary>Saves the pending changes of the object context with the given options.</summary>
        public static void BatchSaveChanges(this ObjectContext context, SaveOptions options)
        {
            context.SaveChanges(options);
        }
    }

    public static class EntityFrameworkManager
    {
        /// <summary>Kept for callers; the saves above always go through EF.</summary>
        public static bool ForceSelectOutput { get; set; }
    }

    public static class LicenseManager
    {
        /// <summary>Records nothing and unlocks nothing.</summary>
        public static void AddLicense(string licenseName, string licenseKey)
        {
        }
    }
}
