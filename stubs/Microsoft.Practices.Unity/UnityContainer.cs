// Stand-in for Unity 3 (Microsoft.Practices.Unity): the container members the project calls, handed on to the served Unity 5 container.
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Practices.ServiceLocation;

namespace Microsoft.Practices.Unity
{
    /// <summary>
    /// Declares only a few of Unity 3's container members; Unity's own interface also has
    /// CreateChildContainer, BuildUp, Teardown, AddExtension and more, which this stub lacks.
    /// </summary>
    public interface IUnityContainer : IDisposable
    {
        IUnityContainer RegisterType(Type from, Type to, string name, LifetimeManager lifetimeManager, params InjectionMember[] injectionMembers);
        IUnityContainer RegisterInstance(Type t, string name, object instance, LifetimeManager lifetime);
        object Resolve(Type t, string name);
        IEnumerable<object> ResolveAll(Type t);
        IEnumerable<ContainerRegistration> Registrations { get; }
    }

    public class UnityContainer : IUnityContainer
    {
        private readonly global::Unity.IUnityContainer m_inner = new global::Unity.UnityContainer();

        public UnityContainer()
        {
            // Constructors that ask for this container get this wrapper.
            m_inner.RegisterInstance(typeof(IUnityContainer), null, this, new global::Unity.Lifetime.ExternallyControlledLifetimeManager());
        }

        public IUnityContainer RegisterType(Type from, Type to, string name, LifetimeManager lifetimeManager, params InjectionMember[] injectionMembers)
        {
            var members = (injectionMembers ?? new InjectionMember[0]).Select(m => m.ToUnity()).ToArray();
            var lifetime = lifetimeManager == null ? null : (global::Unity.Lifetime.ITypeLifetimeManager)lifetimeManager.ToUnity();
            if (from != null && to != null && from != to && lifetime != null)
            {
                // As Unity 3: the lifetime is kept on the mapped-to type and 'from' is mapped to it, so every type mapped to 'to' shares its object.
                m_inner.RegisterType(to, to, name, lifetime, members);
                m_inner.RegisterType(from, to, name, null);
            }
            else
                m_inner.RegisterType(from ?? to, to ?? from, name, lifetime, members);
            return this;
        }

        public IUnityContainer RegisterInstance(Type t, string name, object instance, LifetimeManager lifetime)
        {
            m_inner.RegisterInstance(t, name, instance, (global::Unity.Lifetime.IInstanceLifetimeManager)(lifetime ?? new ContainerControlledLifetimeManager()).ToUnity());
            return this;
        }

        public object Resolve(Type t, string name)
        {
            try
            {
                return m_inner.Resolve(t, name);
            }
            catch (global::Unity.ResolutionFailedException ex)
            {
                throw new ResolutionFailedException(t, name, ex.Message, ex);
            }
        }

        public IEnumerable<object> ResolveAll(Type t)
        {
            try
            {
                return ((IEnumerable<object>)m_inner.Resolve(t.MakeArrayType(), null)).ToList();
            }
            catch (global::Unity.ResolutionFailedException ex)
            {
                throw new ResolutionFailedException(t, null, ex.Message, ex);
            }
        }

        public IEnumerable<ContainerRegistration> Registrations
        {
            get { return m_inner.Registrations.Select(r => new ContainerRegistration(r.RegisteredType, r.MappedToType, r.Name)).ToList(); }
        }

        internal bool IsRegistered(Type t, string name)
        {
            return m_inner.IsRegistered(t, name);
        }

        public void Dispose()
        {
            m_inner.Dispose();
        }
    }

    /// <summary>
    /// Holds only the registered type, the mapped-to type and the name; Unity 3's registration also
    /// reports its lifetime manager and that manager's type.
    /// </summary>
    public class ContainerRegistration
    {
        public ContainerRegistration(Type registeredType, Type mappedToType, string name)
        {
            RegisteredType = registeredType;
            MappedToType = mappedToType;
            Name = name;
        }

        public Type RegisteredType { get; private set; }
        public Type MappedToType { get; private set; }
        public string Name { get; private set; }
    }

    /// <summary>
    /// Unlike Unity's LifetimeManager, this has no GetValue, SetValue or RemoveValue to override;
    /// it only converts itself to the matching Unity 5 manager.
    /// </summary>
    public abstract class LifetimeManager
    {
        internal abstract global::Unity.Lifetime.LifetimeManager ToUnity();
    }

    /// <summary>One instance for the container's life.</summary>
    public class ContainerControlledLifetimeManager : LifetimeManager
    {
        internal override global::Unity.Lifetime.LifetimeManager ToUnity() { return new global::Unity.Lifetime.ContainerControlledLifetimeManager(); }
    }

    public class TransientLifetimeManager : LifetimeManager
    {
        internal override global::Unity.Lifetime.LifetimeManager ToUnity() { return new global::Unity.Lifetime.TransientLifetimeManager(); }
    }

    public class ExternallyControlledLifetimeManager : LifetimeManager
    {
        internal override global::Unity.Lifetime.LifetimeManager ToUnity() { return new global::Unity.Lifetime.ExternallyControlledLifetimeManager(); }
    }

    public abstract class InjectionMember
    {
        internal abstract global::Unity.Injection.InjectionMember ToUnity();
    }

    /// <summary>Picks the constructor by its arguments: a Type is resolved from the container, any other value is passed as is.</summary>
    public class InjectionConstructor : InjectionMember
    {
        private readonly object[] m_parameterValues;

        public InjectionConstructor(params object[] parameterValues)
        {
            m_parameterValues = parameterValues ?? new object[0];
        }

        internal override global::Unity.Injection.InjectionMember ToUnity()
        {
            var values = m_parameterValues.Select(v => v is Type ? new global::Unity.Injection.ResolvedParameter((Type)v) : v).ToArray();
            return new global::Unity.Injection.InjectionConstructor(values);
        }
    }

    public class ResolutionFailedException : Exception
    {
        public ResolutionFailedException(Type typeRequested, string nameRequested, string message, Exception innerException)
            : base(message, innerException)
        {
            TypeRequested = typeRequested == null ? null : typeRequested.FullName;
            NameRequested = nameRequested;
        }

        public string TypeRequested { get; private set; }
        public string NameRequested { get; private set; }
    }

    public static class UnityContainerExtensions
    {
        public static IUnityContainer RegisterType<T>(this IUnityContainer container, LifetimeManager lifetimeManager, params InjectionMember[] injectionMembers)
        { return container.RegisterType(typeof(T), null, null, lifetimeManager, injectionMembers); }

        public static IUnityContainer RegisterType<TFrom, TTo>(this IUnityContainer container, params InjectionMember[] injectionMembers) where TTo : TFrom
        { return container.RegisterType(typeof(TFrom), typeof(TTo), null, null, injectionMembers); }

        public static IUnityContainer RegisterType<TFrom, TTo>(this IUnityContainer container, LifetimeManager lifetimeManager, params InjectionMember[] injectionMembers) where TTo : TFrom
        { return container.RegisterType(typeof(TFrom), typeof(TTo), null, lifetimeManager, injectionMembers); }

        public static IUnityContainer RegisterType<TFrom, TTo>(this IUnityContainer container, string name, params InjectionMember[] injectionMembers) where TTo : TFrom
        { return container.RegisterType(typeof(TFrom), typeof(TTo), name, null, injectionMembers); }

        public static IUnityContainer RegisterType(this IUnityContainer container, Type from, Type to, string name, params InjectionMember[] injectionMembers)
        { return container.RegisterType(from, to, name, null, injectionMembers); }

        public static IUnityContainer RegisterInstance<T>(this IUnityContainer container, T instance)
        { return container.RegisterInstance(typeof(T), null, instance, new ContainerControlledLifetimeManager()); }

        public static IUnityContainer RegisterInstance<T>(this IUnityContainer container, T instance, LifetimeManager lifetimeManager)
        { return container.RegisterInstance(typeof(T), null, instance, lifetimeManager); }

        public static IUnityContainer RegisterInstance<T>(this IUnityContainer container, string name, T instance, LifetimeManager lifetimeManager)
        { return container.RegisterInstance(typeof(T), name, instance, lifetimeManager); }

        public static IUnityContainer RegisterInstance(this IUnityContainer container, Type t, object instance)
        { return container.RegisterInstance(t, null, instance, new ContainerControlledLifetimeManager()); }

        public static IUnityContainer RegisterInstance(this IUnityContainer container, Type t, object instance, LifetimeManager lifetimeManager)
        { return container.RegisterInstance(t, null, instance, lifetimeManager); }

        public static T Resolve<T>(this IUnityContainer container)
        { return (T)container.Resolve(typeof(T), null); }

        public static T Resolve<T>(this IUnityContainer container, string name)
        { return (T)container.Resolve(typeof(T), name); }

        public static IEnumerable<T> ResolveAll<T>(this IUnityContainer container)
        { return container.ResolveAll(typeof(T)).Cast<T>(); }

        public static bool IsRegistered<T>(this IUnityContainer container)
        { return container.IsRegistered(typeof(T), null); }

        public static bool IsRegistered(this IUnityContainer container, Type typeToCheck, string nameToCheck)
        {
            var unity = container as UnityContainer;
            if (unity != null)
                return unity.IsRegistered(typeToCheck, nameToCheck);
            return container.Registrations.Any(r => r.RegisteredType == typeToCheck && r.Name == nameToCheck);
        }
    }

    /// <summary>Service locator over a container.</summary>
    public class UnityServiceLocator : ServiceLocatorImplBase
    {
        private readonly IUnityContainer m_container;

        /// <summary>
        /// Unity's UnityServiceLocator also registers itself in the container as the
        /// IServiceLocator and disposes the container when disposed; this one only keeps the
        /// reference.
        /// </summary>
        public UnityServiceLocator(IUnityContainer container)
        {
            m_container = container;
        }

        protected override object DoGetInstance(Type serviceType, string key)
        {
            return m_container.Resolve(serviceType, key);
        }

        protected override IEnumerable<object> DoGetAllInstances(Type serviceType)
        {
            return m_container.ResolveAll(serviceType);
        }
    }
}

namespace Microsoft.Practices.Unity.Utility
{
    public static class Guard
    {
        public static void ArgumentNotNull(object argumentValue, string argumentName)
        {
            if (argumentValue == null)
                throw new ArgumentNullException(argumentName);
        }

        public static void ArgumentNotNullOrEmpty(string argumentValue, string argumentName)
        {
            if (argumentValue == null)
                throw new ArgumentNullException(argumentName);
            if (argumentValue.Length == 0)
                throw new ArgumentException("The provided string argument must not be empty.", argumentName);
        }
    }
}
