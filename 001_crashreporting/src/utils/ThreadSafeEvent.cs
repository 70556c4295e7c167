using System;

namespace crashreporting.utils
{
    /// <summary>
    /// An event whose handlers may be added, removed and raised from any thread.
    /// </summary>
    public class ThreadSafeEvent<T> where T : EventArgs
    {
        private readonly object m_lock = new object();
        private EventHandler<T> m_handlers;

        public void AddHandler(EventHandler<T> handler)
        {
            lock (m_lock)
                m_handlers += handler;
        }

        public void RemoveHandler(EventHandler<T> handler)
        {
            lock (m_lock)
                m_handlers -= handler;
        }

        public void RaiseEvent(object sender, T args)
        {
            EventHandler<T> handlers;
            lock (m_lock)
                handlers = m_handlers;

            if (handlers != null)
                handlers(sender, args);
        }
    }
}
