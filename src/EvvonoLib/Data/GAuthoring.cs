//  GAuthoring.cs - Provides for the creation of new tables

using Evvono.Collections;
using System;
using System.Data;
using System.Text;
using System.Windows.Forms;

namespace Evvono.Data {
    /// <summary>
    /// GAuthoring is used to author new tables.
    /// </summary>
    public unsafe partial class GAuthoring
    {
        #region private static const declarations

        /// <summary>
        /// These three arrays are parallel: the entry at position i in each describes the same
        /// column type. Keep their order in step when adding entries.
        /// A plain DECIMAL is an integer in Firebird, hence the scale. UINT (a string-table entry
        /// ID) is a BIGINT domain of that name, which Table() tells apart by the column's domain.
        /// </summary>
        static private string[] SystemTypesString;
        static private string[] TypeStrings;
        static private System.Type[] Types;

        static GAuthoring() {
            SystemTypesString = new string[] {
                "TEXT", "SHORT", "LONG", "FLOAT", "DOUBLE", "TIMESTAMP", "VARYING", "INT64", "UINT"
            };
            TypeStrings = new string[] {
                "CHAR", "SMALLINT", "INTEGER", "FLOAT", "DOUBLE PRECISION", "TIMESTAMP", "VARCHAR", "DECIMAL(18,4)", "UINT"
            };
            Types = new System.Type[] {
                typeof(char[]), typeof(short), typeof(int), typeof(float),
                typeof(double), typeof(System.DateTime), typeof(string), typeof(decimal), typeof(uint)
            };
        }

        #endregion

        #region private instance declarations

        private bool m_NewTable;
        private string m_CurrentTableRealName;
        private string m_CurrentTableTempName;
        private FirebirdSql.Data.FirebirdClient.FbConnection m_database;
        private string m_File;

        #endregion

        #region GAuthoring events

        public delegate void LoadProgress(string ProgressText, float in_Progress);

        #endregion

        #region public instance methods

        public DataTable Table(string in_TableName) {
            return Table(in_TableName, null);
        }

        public void DeleteTable(string in_TableName) {
            Exec(true, "DROP TABLE " + in_TableName);
        }

        #endregion

        #region private static methods

        /// <summary>
        /// IndexOf returns -1 for an unmapped type. Indexing with -1 throws, and the throw is
        /// caught here, so any unmapped type gives "UNKNOWN".
        /// </summary>
        private static string TypeToString(System.Type type) {
            try {
                return TypeStrings[System.Array.IndexOf(Types, type)];
            } catch (Exception) {}
            return "UNKNOWN";
        }

        /// <summary>
        /// The lookup is case-insensitive because of ToUpper. An unknown name gives -1, which
        /// throws and falls back to Object; a null Str throws on ToUpper and takes the same path.
        /// </summary>
        private static System.Type StringToType(string Str) {
            try {
                return Types[System.Array.IndexOf(SystemTypesString, Str.ToUpper())];
            } catch (Exception) {}
            return typeof(System.Object);
        }

        #endregion

        #region private instance methods

        /// <summary>
        /// Ends the transaction before dropping the temporary table.
        /// </summary>
        private void CancelSave() {
            EndTransaction(m_database, 0);
            DeleteTable(m_CurrentTableTempName);
        }

        /// <summary>
        /// Builds, e.g., "CREATE UNIQUE INDEX IX ON tmp (A, B)". The index is created on the
        /// temporary table, not the real one.
        /// </summary>
        private DBError AddIndex(DataIndex Idx) {
            StringBuilder sb = new StringBuilder("CREATE ");
            if (Idx.Unique) sb.Append("UNIQUE ");
            sb.Append("INDEX ");
            sb.Append(Idx.Name);
            sb.Append(" ON ");
            sb.Append(m_CurrentTableTempName);
            sb.Append(" (");
            int i = 0;
            // With zero columns the statement ends in "()".
            if (i < Idx.Columns.Length) {
                do {
                    if (i > 0) sb.Append(", ");
                    sb.Append(Idx.Columns[i]);
                    i++;
                } while(i < Idx.Columns.Length);
            }
            sb.Append(")");
            if (Exec(false, sb.ToString()) != 0) {
                // On failure the whole save is abandoned, not just this index.
                CancelSave();
                return DBError.err_invalid_data_in_index;
            }
            return DBError.err_no_error;
        }
        #endregion
    }
}
