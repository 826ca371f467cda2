using System;
using System.Collections.Generic;

namespace Meltazo.IO
{
    /// <summary>
    /// Provides structured information for Finished events that dispose of their sender.
    /// </summary>
    /// <typeparam name="T">Type of items in a collection that are to be disposed.</typeparam>
    public class DisposingEnumerableEventArgs<T> : EventArgs
    {
        IEnumerable<T> m_items;

        /// <summary>
        /// A null collection is rejected so handlers can enumerate Items without checking for null.
        /// </summary>
        public DisposingEnumerableEventArgs(IEnumerable<T> items)
        {
            if (items is null)
            {
                throw new ArgumentNullException(nameof(items));
            }

            m_items = items;
        }

        /// <summary>
        /// Gets the set of items contained by the sender.
        /// </summary>
        public IEnumerable<T> Items
        {
            get
            {
                return m_items;
            }
        }
    }
}
