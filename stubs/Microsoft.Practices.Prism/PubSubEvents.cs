// Stand-in for Prism 5's Microsoft.Practices.Prism.PubSubEvents: an event aggregator whose events call their
// subscribers on the publisher's thread, in the order they subscribed.
using System;
using System.Collections.Generic;
using System.Linq;

namespace Microsoft.Practices.Prism.PubSubEvents
{
    public interface IEventAggregator
    {
        TEventType GetEvent<TEventType>() where TEventType : EventBase, new();
    }

    /// <summary>One event object per event type.</summary>
    public class EventAggregator : IEventAggregator
    {
        private readonly Dictionary<Type, EventBase> m_events = new Dictionary<Type, EventBase>();

        /// <summary>
        /// Events are created with new() under a lock. Prism 5's aggregator also gives each new
        /// event the SynchronizationContext it captured, which UI-thread subscriptions use.
        /// </summary>
        public TEventType GetEvent<TEventType>() where TEventType : EventBase, new()
        {
            lock (m_events)
            {
                EventBase existing;
                if (!m_events.TryGetValue(typeof(TEventType), out existing))
                {
                    existing = new TEventType();
                    m_events[typeof(TEventType)] = existing;
                }
                return (TEventType)existing;
            }
        }
    }

    public sealed class SubscriptionToken
    {
    }

    public abstract class EventBase
    {
        private readonly List<KeyValuePair<SubscriptionToken, Delegate>> m_subscriptions = new List<KeyValuePair<SubscriptionToken, Delegate>>();

        internal SubscriptionToken AddSubscription(Delegate action)
        {
            if (action == null)
                throw new ArgumentNullException("action");
            var token = new SubscriptionToken();
            lock (m_subscriptions)
                m_subscriptions.Add(new KeyValuePair<SubscriptionToken, Delegate>(token, action));
            return token;
        }

        internal List<Delegate> Subscribers()
        {
            lock (m_subscriptions)
                return m_subscriptions.Select(s => s.Value).ToList();
        }

        internal void RemoveFirst(Func<KeyValuePair<SubscriptionToken, Delegate>, bool> match)
        {
            lock (m_subscriptions)
            {
                int index = m_subscriptions.FindIndex(s => match(s));
                if (index >= 0)
                    m_subscriptions.RemoveAt(index);
            }
        }

        public void Unsubscribe(SubscriptionToken token)
        {
            RemoveFirst(s => ReferenceEquals(s.Key, token));
        }
    }

    public class PubSubEvent<TPayload> : EventBase
    {
        /// <summary>Subscribers are held strongly until they unsubscribe.</summary>
        public SubscriptionToken Subscribe(Action<TPayload> action)
        {
            // Prism 5's default Subscribe keeps only a weak reference to the action, so its
            // subscribers can be collected without unsubscribing.
            return AddSubscription(action);
        }

        public void Publish(TPayload payload)
        {
            foreach (Action<TPayload> action in Subscribers())
                action(payload);
        }

        public void Unsubscribe(Action<TPayload> subscriber)
        {
            RemoveFirst(s => Equals(s.Value, subscriber));
        }
    }
}

namespace Microsoft.Practices.Prism.Events
{
    /// <summary>Prism 4's events namespace, which 073's views still import; the project calls nothing in it.</summary>
    internal static class NamespaceMarker
    {
    }
}
