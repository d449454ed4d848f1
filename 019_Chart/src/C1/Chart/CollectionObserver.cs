using System;
using System.Collections.Generic;
using System.Linq;
using System.Collections.Specialized;

namespace C1.Chart
{
    /// <summary>
    /// Observe <see cref="INotifyCollectionChanged"/> collections and invokes the action whenever any collection has been changed.
    /// </summary>
    /// <exclude/>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class CollectionObserver
    {
        private List<INotifyCollectionChanged> _collections = new List<INotifyCollectionChanged>();
        private Action _action;

        /// <summary>
        /// Create an instance of CollectionObserver with specified action.
        /// </summary>
        /// <param name="action">An action to be done when specified collections changed.</param>
        public CollectionObserver(Action action)
        {
            _action = action;
        }

        /// <summary>
        /// Attach <see cref="CollectionChanged"/> event handler to specified collections and start observing.
        /// </summary>
        /// <param name="collection"><see cref="INotifyCollectionChanged"/> objects to be observed.</param>
        public void Attach(IList<INotifyCollectionChanged> collection)
        {
            // Unhooks earlier collections first, so each Attach replaces what was watched rather
            // than adding to it.
            Detach();

            if (collection != null)
            {
                _collections.AddRange(collection);
                foreach (var item in _collections)
                {
                    // The handler is subscribed once per list entry, so a collection listed twice
                    // fires the action twice.
                    item.CollectionChanged += CollectionChangd;
                }
            }
        }

        /// <summary>
        /// Detach <see cref="CollectionChanged"/> event from collections and stop observing them.
        /// </summary>
        public void Detach()
        {
            foreach (var item in _collections)
            {
                item.CollectionChanged -= CollectionChangd;
            }

            _collections.Clear();
        }

        private void CollectionChangd(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (_action != null)
            {
                _action();
            }
        }        
    }
}
