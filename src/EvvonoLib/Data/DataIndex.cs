/*
 * Describes a named index by its ordered column names and a uniqueness flag. The property grid
 * edits Columns through ColumnSelector and shows them through ColumnConverter, and
 * GAuthoring.AddIndex turns the index into a CREATE INDEX statement.
 */
using System.ComponentModel;

namespace Evvono.Data {
    /// <summary>
    /// DataIndex is an index
    /// </summary>
    public class DataIndex
    {

        private string _Name;

        public DataIndex(string Name, string[] Columns, bool Unique)
        {
            _Columns = Columns;
            _Name = Name;
            _Unique = Unique;
        }
        public DataIndex(string Name) {
            // An empty array rather than null, so ToString and AddIndex can read Length.
            _Columns = new string[0];
            _Name = Name;
            _Unique = false;
        }
        private string[] _Columns;

        [Editor(typeof(Evvono.ComponentModel.Design.ColumnSelector), typeof(System.Drawing.Design.UITypeEditor)), TypeConverter(typeof(Evvono.ComponentModel.Design.ColumnConverter))] 
        public string[] Columns {
            get {
                return _Columns;
            }
            set {
                _Columns = value;
            }
        }
        public string Name {
            get {
                return _Name;
            }
        }

        private bool _Unique;

        public bool Unique {
            get {
                return _Unique;
            }
            set {
                _Unique = value;
            }
        }

        public override string ToString()
        {
            // Unique indexes show in brackets, for example "[PK] (2)" against "PK (2)" for two
            // columns.
            if (_Unique) {
                return "[" + _Name + "] (" + _Columns.Length + ")";
            } else {
                return _Name + " (" + _Columns.Length + ")";
            }
        }
    }
}
