namespace RnD.Common.Enums
{
    /// <summary>
    /// Types of event processing
    /// </summary>
    public enum EventManagerType
    {
        /// <summary>
        /// Processing is asynchronous
        /// </summary>
        Asynchronous,
        /// <summary>
        /// Processing is synchronous
        /// </summary>
        Synchronous,
        /// <summary>
        /// Asynchronous processing without threaded execution: the integration web service's
        /// (013) mode when a request asks for none.
        /// </summary>
        AsynchronousNoThreadedExecution,
        /// <summary>
        /// The mode of a factory whose caller names none (013's ServiceLocator).
        /// </summary>
        Default,
        /// <summary>
        /// The mode the sample initializer (012) opens its factory in.
        /// </summary>
        DesignTimeDesigner,
        /// <summary>
        /// Events are left to the event manager of the cluster node: no client is called
        /// </summary>
        ClusterNode,
        Async = Asynchronous,
        Sync = Synchronous
    }
}
