// Stand-in for Prism 5's Microsoft.Practices.Prism.PubSubEvents: an event aggregator whose events call their
// subscribers on the publisher's thread (or the subscriber's SynchronizationContext for ThreadOption.UIThread).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;

namespace Microsoft.Practices.Prism.PubSubEvents
{
    public interface IEventAggregator
    {
        TEventType GetEvent<TEventType>() where TEventType : EventBase, new();
    }

    public class EventAggregator : IEventAggregator
    {
        private readonly Dictionary<Type, EventBase> m_events = new Dictionary<Type, EventBase>();
        private readonly SynchronizationContext m_context = SynchronizationContext.Current;

        public TEventType GetEvent<TEventType>() where TEventType : EventBase, new()
        {
            lock (m_events)
            {
                EventBase existing;
                if (!m_events.TryGetValue(typeof(TEventType), out existing))
                {
                    existing = new TEventType { SynchronizationContext = m_context };
                    m_events[typeof(TEventType)] = existing;
                }
                return (TEventType)existing;
            }
        }
    }

    public enum ThreadOption
    {
        PublisherThread,
        UIThread,
        BackgroundThread
    }

    public sealed class SubscriptionToken : IEquatable<SubscriptionToken>, IDisposable
    {
        private readonly Guid m_token = Guid.NewGuid();
        private Action<SubscriptionToken> m_unsubscribe;

        public SubscriptionToken(Action<SubscriptionToken> unsubscribeAction)
        {
            m_unsubscribe = unsubscribeAction;
        }

        public bool Equals(SubscriptionToken other) { return other != null && m_token == other.m_token; }

        public override bool Equals(object obj) { return Equals(obj as SubscriptionToken); }

        public override int GetHashCode() { return m_token.GetHashCode(); }

        public void Dispose()
        {
            if (m_unsubscribe != null)
            {
                m_unsubscribe(this);
                m_unsubscribe = null;
            }
        }
    }

    public abstract class EventBase
    {
        private readonly List<Subscription> m_subscriptions = new List<Subscription>();

        public SynchronizationContext SynchronizationContext { get; set; }

        internal sealed class Subscription
        {
            public SubscriptionToken Token;
            public Delegate Action;
            public Delegate Filter;
            public ThreadOption ThreadOption;
        }

        internal SubscriptionToken AddSubscription(Delegate action, Delegate filter, ThreadOption threadOption)
        {
            if (action == null)
                throw new ArgumentNullException("action");
            if (threadOption == ThreadOption.UIThread && SynchronizationContext == null)
                throw new InvalidOperationException("To use the UIThread option for subscribing, the EventAggregator must be constructed on the UI thread.");
            var token = new SubscriptionToken(Unsubscribe);
            lock (m_subscriptions)
                m_subscriptions.Add(new Subscription { Token = token, Action = action, Filter = filter, ThreadOption = threadOption });
            return token;
        }

        internal List<Subscription> Snapshot()
        {
            lock (m_subscriptions)
                return m_subscriptions.ToList();
        }

        internal void RemoveWhere(Predicate<Subscription> match)
        {
            lock (m_subscriptions)
                m_subscriptions.RemoveAll(match);
        }

        public virtual void Unsubscribe(SubscriptionToken token)
        {
            RemoveWhere(s => s.Token.Equals(token));
        }

        public virtual bool Contains(SubscriptionToken token)
        {
            return Snapshot().Any(s => s.Token.Equals(token));
        }
    }

    public class PubSubEvent<TPayload> : EventBase
    {
        public SubscriptionToken Subscribe(Action<TPayload> action)
        {
            return Subscribe(action, ThreadOption.PublisherThread, false, null);
        }

        public SubscriptionToken Subscribe(Action<TPayload> action, ThreadOption threadOption)
        {
            return Subscribe(action, threadOption, false, null);
        }

        public SubscriptionToken Subscribe(Action<TPayload> action, bool keepSubscriberReferenceAlive)
        {
            return Subscribe(action, ThreadOption.PublisherThread, keepSubscriberReferenceAlive, null);
        }

        public SubscriptionToken Subscribe(Action<TPayload> action, ThreadOption threadOption, bool keepSubscriberReferenceAlive)
        {
            return Subscribe(action, threadOption, keepSubscriberReferenceAlive, null);
        }

        /// <summary>Subscribers are held strongly whatever keepSubscriberReferenceAlive says; Unsubscribe releases them.</summary>
        public virtual SubscriptionToken Subscribe(Action<TPayload> action, ThreadOption threadOption, bool keepSubscriberReferenceAlive, Predicate<TPayload> filter)
        {
            return AddSubscription(action, filter, threadOption);
        }

        public virtual void Publish(TPayload payload)
        {
            foreach (var subscription in Snapshot())
            {
                var filter = (Predicate<TPayload>)subscription.Filter;
                if (filter != null && !filter(payload))
                    continue;
                var action = (Action<TPayload>)subscription.Action;
                switch (subscription.ThreadOption)
                {
                    case ThreadOption.UIThread:
                        if (SynchronizationContext.Current == SynchronizationContext)
                            action(payload);
                        else
                            SynchronizationContext.Post(o => action((TPayload)o), payload);
                        break;
                    case ThreadOption.BackgroundThread:
                        ThreadPool.QueueUserWorkItem(o => action((TPayload)o), payload);
                        break;
                    default:
                        action(payload);
                        break;
                }
            }
        }

        public virtual void Unsubscribe(Action<TPayload> subscriber)
        {
            RemoveWhere(s => Equals(s.Action, subscriber));
        }

        public virtual bool Contains(Action<TPayload> subscriber)
        {
            return Snapshot().Any(s => Equals(s.Action, subscriber));
        }
    }
}

namespace Microsoft.Practices.Prism.Events
{
    /// <summary>Prism 4's name for an aggregated event; 073's views still import this namespace.</summary>
    public class CompositePresentationEvent<TPayload> : PubSubEvents.PubSubEvent<TPayload>
    {
    }
}
