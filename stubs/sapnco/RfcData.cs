// Stand-in for the RFC connector (SAP.Middleware.Connector): function parameters, structures and tables.
// A field or parameter comes into being on its first set or get by name.
using System;
using System.Collections;
using System.Collections.Generic;

namespace SAP.Middleware.Connector
{
    public interface IRfcStructure
    {
        void SetValue(string name, object value);
        object GetValue(string name);
        string GetString(string name);
        int GetInt(string name);
        IRfcStructure GetStructure(string name);
        IRfcTable GetTable(string name);
    }

    // Row access by index; the IRfcStructure members work on the current row (the last appended).
    public interface IRfcTable : IRfcStructure, IEnumerable<IRfcStructure>
    {
        int RowCount { get; }
        IRfcStructure this[int index] { get; }
        int CurrentIndex { get; set; }
        IRfcStructure CurrentRow { get; }
        void Append();
        void Clear();
    }

    public interface IRfcFunction : IRfcStructure
    {
        RfcFunctionMetadata Metadata { get; }
        void Invoke(RfcDestination destination);
    }

    public class RfcStructure : IRfcStructure
    {
        /// <summary>
        /// An unknown name answers null here (0 or "" from GetInt and GetString), whereas NCo
        /// checks names against the function's metadata and throws for a field it does not define.
        /// </summary>
        private readonly Dictionary<string, object> values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

        public void SetValue(string name, object value) { values[name] = value; }

        public object GetValue(string name)
        {
            object value;
            return values.TryGetValue(name, out value) ? value : null;
        }

        public string GetString(string name) { return Convert.ToString(GetValue(name)) ?? ""; }

        public int GetInt(string name)
        {
            object value = GetValue(name);
            return value == null || "".Equals(value) ? 0 : Convert.ToInt32(value);
        }

        public IRfcStructure GetStructure(string name) { return Get<IRfcStructure>(name, () => new RfcStructure()); }

        public IRfcTable GetTable(string name) { return Get<IRfcTable>(name, () => new RfcTable()); }

        private T Get<T>(string name, Func<T> create) where T : class
        {
            T value = GetValue(name) as T;
            if (value == null)
            {
                value = create();
                values[name] = value;
            }
            return value;
        }
    }

    public class RfcTable : IRfcTable
    {
        private readonly List<IRfcStructure> rows = new List<IRfcStructure>();

        public int RowCount { get { return rows.Count; } }
        public IRfcStructure this[int index] { get { return rows[index]; } }
        public int CurrentIndex { get; set; }
        public IRfcStructure CurrentRow { get { return rows[CurrentIndex]; } }

        public void Append()
        {
            rows.Add(new RfcStructure());
            CurrentIndex = rows.Count - 1;
        }

        public void Clear()
        {
            rows.Clear();
            CurrentIndex = 0;
        }

        public void SetValue(string name, object value) { CurrentRow.SetValue(name, value); }
        public object GetValue(string name) { return CurrentRow.GetValue(name); }
        public string GetString(string name) { return CurrentRow.GetString(name); }
        public int GetInt(string name) { return CurrentRow.GetInt(name); }
        public IRfcStructure GetStructure(string name) { return CurrentRow.GetStructure(name); }
        public IRfcTable GetTable(string name) { return CurrentRow.GetTable(name); }
        public IEnumerator<IRfcStructure> GetEnumerator() { return rows.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return rows.GetEnumerator(); }
    }

    public class RfcFunctionMetadata
    {
        public string Name { get; private set; }

        internal RfcFunctionMetadata(string name) { Name = name; }

        public IRfcFunction CreateFunction() { return new RfcFunction(this); }
    }

    internal class RfcFunction : RfcStructure, IRfcFunction
    {
        public RfcFunctionMetadata Metadata { get; private set; }

        public RfcFunction(RfcFunctionMetadata metadata) { Metadata = metadata; }

        public void Invoke(RfcDestination destination) { destination.Invoke(this); }
    }
}
