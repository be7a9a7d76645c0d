using System;
using System.Collections.Generic;

namespace ZALDETIA.CustomUIFramework.Events
{
    /// <summary>Hands each event type out once, so publishers and subscribers meet on the same event.</summary>
    public interface IEventAggregator
    {
        TEvent GetEvent<TEvent>() where TEvent : EventBase, new();
    }

    /// <summary>The base of every event an aggregator holds.</summary>
    public abstract class EventBase
    {
    }

    /// <summary>An event that delivers its payload to every subscriber, in the order they subscribed.</summary>
    public class CustomUIEvent<TPayload> : EventBase
    {
        private readonly List<Action<TPayload>> m_oSubscribers = new List<Action<TPayload>>();

        public bool HasSubscribers
        {
            get { lock (m_oSubscribers) return m_oSubscribers.Count > 0; }
        }

        /// <summary>Subscribers are kept as long as the event, whatever keepSubscriberReferenceAlive says.</summary>
        public void Subscribe(Action<TPayload> action, bool keepSubscriberReferenceAlive = false)
        {
            lock (m_oSubscribers) m_oSubscribers.Add(action);
        }

        public void Publish(TPayload payload)
        {
            Action<TPayload>[] subscribers;
            lock (m_oSubscribers) subscribers = m_oSubscribers.ToArray();
            foreach (Action<TPayload> subscriber in subscribers)
                subscriber(payload);
        }
    }

    public class EventAggregator : IEventAggregator
    {
        private readonly Dictionary<Type, EventBase> m_oEvents = new Dictionary<Type, EventBase>();

        public TEvent GetEvent<TEvent>() where TEvent : EventBase, new()
        {
            lock (m_oEvents)
            {
                EventBase oEvent;
                if (!m_oEvents.TryGetValue(typeof(TEvent), out oEvent))
                    m_oEvents.Add(typeof(TEvent), oEvent = new TEvent());
                return (TEvent)oEvent;
            }
        }
    }
}
