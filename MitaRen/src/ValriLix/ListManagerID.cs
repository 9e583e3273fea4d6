using System.Collections.Generic;

namespace ValriLix
{
    /// <summary>
    /// Keeps a list and an id-keyed dictionary of the same items in step: the list is the
    /// serialized form, the dictionary the lookup. Items with an id already present are refused.
    /// </summary>
    public class ListManagerID<TKey, TItem> where TItem : IUniqueId<TKey>
    {
        private Dictionary<TKey, TItem> dictionary = new Dictionary<TKey, TItem>();

        /// <summary>
        /// Uses the caller's dictionary as the lookup and fills it from the list.
        /// </summary>
        public void InitializeExternalDictionary(List<TItem> list, Dictionary<TKey, TItem> dict)
        {
            dictionary = dict;
            dictionary.Clear();
            foreach (TItem item in list) dictionary[item.GetID()] = item;
        }

        public void Reset(List<TItem> list)
        {
            list.Clear();
            dictionary.Clear();
        }

        public bool AddItem(List<TItem> list, TItem item)
        {
            if (item == null || dictionary.ContainsKey(item.GetID())) return false;
            list.Add(item);
            dictionary.Add(item.GetID(), item);
            return true;
        }
    }
}
