/*
 * Defines the steps each per-entity builder follows to add one entity set to a shared
 * ODataModelBuilder. BuildModel calls the hooks in a fixed order: the subclass registers the set,
 * its entity type then gets keys, ignored properties and bound operations, and only after that do
 * unbound operations and related builders run.
 */
using System;
using System.Web;
using System.Web.Http;
using Microsoft.AspNet.OData.Builder; // EntityTypeConfiguration, ODataModelBuilder
using Microsoft.AspNet.OData.Extensions;
using Microsoft.AspNet.OData.Routing;
using Microsoft.AspNet.OData.Routing.Conventions;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
	/// <summary>
	/// Base class for odata type builders ..
	/// </summary>
	/// <typeparam name="T"></typeparam>
	/// <seealso cref="Microsoft.AspNet.OData.Builder.EntityTypeConfiguration{T}" />
	public abstract class ModelBuilderBase<T> where T : class
	{
		protected abstract EntitySetConfiguration<T> RegisterEntitySet(ODataModelBuilder builder);

		/// <summary>
		/// Each HasKey call made here adds to the entity's key, so several calls give a composite
		/// key.
		/// </summary>
		protected abstract void RegisterEntityKeys(EntityTypeConfiguration<T> typeConfig);

		protected virtual void IgnoreProperties(EntityTypeConfiguration<T> typeConfig)
		{
		}

		protected virtual void RegisterBoundControllerFunctionsAndActions(EntityTypeConfiguration<T> typeConfig)
		{
		}

		protected virtual void RegisterUnboundControllerFunctionsAndActions(ODataModelBuilder builder)
		{
		}

		protected virtual void BuildRelatedEntities(ODataModelBuilder builder)
		{
		}

		/// <summary>
		/// Main Method for creating the Entity Type Configuration
		/// </summary>
		/// <param name="builder"></param>
		public void BuildModel(ODataModelBuilder builder)
		{
			// The set is registered first because every type hook after it works on the EntityType
			// that the set exposes.
			EntityTypeConfiguration<T> typeConfig = RegisterEntitySet(builder).EntityType;

			RegisterEntityKeys(typeConfig);
			IgnoreProperties(typeConfig);
			RegisterBoundControllerFunctionsAndActions(typeConfig);
			RegisterUnboundControllerFunctionsAndActions(builder);
			BuildRelatedEntities(builder);
		}
	}
}
