// Stand-in for the Common Service Locator 1.x (Microsoft.Practices.ServiceLocation): the members the project calls.
using System;
using System.Collections.Generic;

namespace Microsoft.Practices.ServiceLocation
{
    public interface IServiceLocator : IServiceProvider
    {
        object GetInstance(Type serviceType);
        object GetInstance(Type serviceType, string key);
        IEnumerable<object> GetAllInstances(Type serviceType);
        TService GetInstance<TService>();
        TService GetInstance<TService>(string key);
        IEnumerable<TService> GetAllInstances<TService>();
    }

    public delegate IServiceLocator ServiceLocatorProvider();

    public static class ServiceLocator
    {
        private static ServiceLocatorProvider s_provider;

        public static IServiceLocator Current
        {
            get
            {
                if (s_provider == null)
                    throw new InvalidOperationException("ServiceLocationProvider must be set.");
                return s_provider();
            }
        }

        public static void SetLocatorProvider(ServiceLocatorProvider newProvider)
        {
            s_provider = newProvider;
        }
    }

    /// <summary>
    /// Only the message-and-inner-exception constructor exists here. The library's
    /// ActivationException also has parameterless, message-only and serialization constructors.
    /// </summary>
    public class ActivationException : Exception
    {
        public ActivationException(string message, Exception innerException) : base(message, innerException) { }
    }

    /// <summary>Base that routes the generic and keyless calls to two abstract ones.</summary>
    public abstract class ServiceLocatorImplBase : IServiceLocator
    {
        protected abstract object DoGetInstance(Type serviceType, string key);
        protected abstract IEnumerable<object> DoGetAllInstances(Type serviceType);

        public object GetService(Type serviceType) { return GetInstance(serviceType, null); }
        /// <summary>
        /// These members are not virtual here, whereas in the Common Service Locator they are
        /// virtual and can be overridden.
        /// </summary>
        public object GetInstance(Type serviceType) { return GetInstance(serviceType, null); }

        public object GetInstance(Type serviceType, string key)
        {
            try { return DoGetInstance(serviceType, key); }
            catch (Exception ex)
            {
                throw new ActivationException("Activation error occurred while trying to get instance of type " + serviceType.Name + ", key \"" + key + "\"", ex);
            }
        }

        public IEnumerable<object> GetAllInstances(Type serviceType)
        {
            try { return DoGetAllInstances(serviceType); }
            catch (Exception ex)
            {
                throw new ActivationException("Activation error occurred while trying to get all instances of type " + serviceType.Name, ex);
            }
        }

        public TService GetInstance<TService>() { return (TService)GetInstance(typeof(TService), null); }
        public TService GetInstance<TService>(string key) { return (TService)GetInstance(typeof(TService), key); }

        public IEnumerable<TService> GetAllInstances<TService>()
        {
            foreach (object item in GetAllInstances(typeof(TService)))
                yield return (TService)item;
        }
    }
}
