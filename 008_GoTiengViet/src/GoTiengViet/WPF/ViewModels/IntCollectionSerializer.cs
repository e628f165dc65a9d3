/*
 * Stores an integer collection as space-separated text, and fills an existing collection back from
 * such text.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace GoTiengViet.WPF.ViewModels
{
    public sealed class IntCollectionSerializer : IValueSerializer
    {
        public bool Handles(object model)
        {
            return model is ICollection<int>;
        }

        public string ToStringValue(object model)
        {
            var collection = (ICollection<int>)model;
            return string.Join(" ", collection.Select(o => o.ToString()).ToArray());
        }

        /// <summary>
        /// Clears the collection first, so it ends up holding only the parsed items. Repeated
        /// spaces are skipped, so "0  2" gives 0 and 2. A non-number throws from int.Parse while
        /// the items are being added.
        /// </summary>
        public void FromStringToModel(object model, string value)
        {
            var collection = (ICollection<int>)model;
            collection.Clear();
            var items = value.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).Select(o => int.Parse(o));
            foreach (int item in items)
            {
                collection.Add(item);
            }
        }
    }
}
