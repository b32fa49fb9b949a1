// Stand-in for DevExpress's WinForms controls (no registry serves them): the types and members that
// LegalDocumentSign's forms use, built over System.Windows.Forms. This file: DevExpress.Utils and
// DevExpress.Data, and the small collection every control here uses.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;

namespace DevExpress.Utils
{
    public enum HorzAlignment { Default }
    public enum FormatType { None }
    public enum DefaultBoolean { Default }

    /// <summary>Styling only: kept and not drawn.</summary>
    public class AppearanceObject
    {
        public Color BackColor { get; set; }
        public AppearanceOptions Options { get; } = new AppearanceOptions();
    }

    public class AppearanceOptions
    {
        public bool UseBackColor { get; set; }
    }

    /// <summary>A list that tells its owner when it changes.</summary>
    public class ItemCollection<T> : IEnumerable<T>, IEnumerable
    {
        private readonly List<T> items = new List<T>();
        internal event Action Changed;

        public int Count => items.Count;
        public T this[int index] => items[index];
        public void Add(T item) { items.Add(item); Changed?.Invoke(); }
        public void AddRange(T[] range) { items.AddRange(range); Changed?.Invoke(); }
        public void Clear() { items.Clear(); Changed?.Invoke(); }
        internal int IndexOf(T item) => items.IndexOf(item);
        public IEnumerator<T> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => items.GetEnumerator();
    }
}

namespace DevExpress.Data
{
    public enum ColumnSortOrder { None }

    public class SelectionChangedEventArgs : EventArgs
    {
    }

    public delegate void SelectionChangedEventHandler(object sender, SelectionChangedEventArgs e);
}
