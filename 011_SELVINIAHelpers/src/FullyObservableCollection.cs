/*
 * Subscriptions follow the collection's changes: items arriving in a change are hooked and leaving
 * items are unhooked. Each hooked item's PropertyChanged is forwarded together with the item's
 * current position.
 */
using System;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;

namespace SELVINIA.Helpers
{
    /// <summary>
    /// An ObservableCollection that also reports a property change of any of its items, through
    /// ItemPropertyChanged with the item's index; the sender is the collection.
    /// </summary>
    public class FullyObservableCollection<T> : ObservableCollection<T>
    {
        public event EventHandler<ItemPropertyChangedEventArgs> ItemPropertyChanged;

        public bool isDirty { get; set; }

        /// <summary>
        /// Clearing raises a Reset with no OldItems, so items are unhooked here before the base
        /// clears them. Without this, cleared items would keep forwarding their changes.
        /// </summary>
        protected override void ClearItems()
        {
            foreach (var item in Items)
                Unsubscribe(item);
            base.ClearItems();
        }

        /// <summary>
        /// A Replace lists the old item in OldItems and the new one in NewItems, so the old item is
        /// unhooked before the new one is hooked. Items that do not implement
        /// INotifyPropertyChanged are held but never reported.
        /// </summary>
        protected override void OnCollectionChanged(NotifyCollectionChangedEventArgs e)
        {
            if (e.OldItems != null)
                foreach (T item in e.OldItems)
                    Unsubscribe(item);
            if (e.NewItems != null)
                foreach (T item in e.NewItems)
                    if (item is INotifyPropertyChanged notifying)
                        notifying.PropertyChanged += Item_PropertyChanged;
            base.OnCollectionChanged(e);
        }

        private void Unsubscribe(T item)
        {
            if (item is INotifyPropertyChanged notifying)
                notifying.PropertyChanged -= Item_PropertyChanged;
        }

        private void Item_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // IndexOf returns the first equal item, so an item held twice reports the first index,
            // and it reports twice, once per subscription.
            ItemPropertyChanged?.Invoke(this, new ItemPropertyChangedEventArgs(IndexOf((T)sender), e.PropertyName));
        }
    }

    public class ItemPropertyChangedEventArgs : PropertyChangedEventArgs
    {
        public ItemPropertyChangedEventArgs(int index, string propertyName) : base(propertyName)
        {
            CollectionIndex = index;
        }

        public int CollectionIndex { get; }
    }
}
