//  GAuthoring.Firebird.cs - The database side of GAuthoring, on Firebird in embedded mode

using Evvono.Collections;
using FirebirdSql.Data.FirebirdClient;
using System;
using System.Collections;
using System.Data;
using System.IO;
using System.Text;

namespace Evvono.Data {
    public partial class GAuthoring
    {
        #region private declarations

        /// <summary>
        /// The table a save fills before it replaces the real one; TableNames leaves it out.
        /// </summary>
        private const string TempTableName = "GAUTHORING$TEMP";

        /// <summary>
        /// The save transaction Exec(false, ...) runs in; null when none is open.
        /// </summary>
        private FbTransaction m_transaction;

        #endregion

        #region constructors

        /// <summary>
        /// Opens an existing database; throws when it cannot.
        /// </summary>
        public GAuthoring(string file) {
            m_File = file;
            m_database = new FbConnection(ConnectionString(file));
            m_database.Open();
        }

        public static GAuthoring Create(string file) {
            FbConnection.CreateDatabase(ConnectionString(file));
            return new GAuthoring(file);
        }

        /// <summary>
        /// Closes the connection. Without pooling this also detaches from the file.
        /// </summary>
        public void __dtor() {
            m_database.Dispose();
        }

        #endregion

        #region public instance methods

        /// <summary>
        /// The user tables, in upper case as Firebird keeps unquoted names.
        /// </summary>
        public string[] TableNames {
            get {
                ArrayList names = new ArrayList();
                using (FbCommand cmd = new FbCommand("SELECT RDB$RELATION_NAME FROM RDB$RELATIONS WHERE COALESCE(RDB$SYSTEM_FLAG, 0) = 0 AND RDB$VIEW_BLR IS NULL AND RDB$RELATION_NAME <> @temp ORDER BY 1", m_database)) {
                    cmd.Parameters.AddWithValue("@temp", TempTableName);
                    using (FbDataReader rd = cmd.ExecuteReader()) {
                        while (rd.Read()) names.Add(rd.GetString(0).Trim());
                    }
                }
                return (string[])names.ToArray(typeof(string));
            }
        }

        /// <summary>
        /// Loads a table with its rows. A CHAR(n) column becomes a char[] column whose length n is
        /// in ExtendedProperties["Length"] (a char[] column takes no MaxLength); Save reads it back
        /// from there. in_Progress, if given, gets fractions while the rows load and 2 at the end.
        /// </summary>
        public DataTable Table(string in_TableName, LoadProgress in_Progress) {
            DataTable table = new DataTable(in_TableName);
            using (FbCommand cmd = new FbCommand("SELECT RF.RDB$FIELD_NAME, RF.RDB$FIELD_SOURCE, T.RDB$TYPE_NAME, F.RDB$FIELD_SCALE, F.RDB$CHARACTER_LENGTH, RF.RDB$NULL_FLAG"
                + " FROM RDB$RELATION_FIELDS RF JOIN RDB$FIELDS F ON F.RDB$FIELD_NAME = RF.RDB$FIELD_SOURCE"
                + " JOIN RDB$TYPES T ON T.RDB$FIELD_NAME = 'RDB$FIELD_TYPE' AND T.RDB$TYPE = F.RDB$FIELD_TYPE"
                + " WHERE RF.RDB$RELATION_NAME = @name ORDER BY RF.RDB$FIELD_POSITION", m_database)) {
                cmd.Parameters.AddWithValue("@name", in_TableName.ToUpper());
                using (FbDataReader rd = cmd.ExecuteReader()) {
                    while (rd.Read()) {
                        string typeName = rd.GetString(1).Trim() == "UINT" ? "UINT" : rd.GetString(2).Trim();
                        bool scaled = !rd.IsDBNull(3) && rd.GetInt16(3) < 0;
                        DataColumn col = table.Columns.Add(rd.GetString(0).Trim(), scaled ? typeof(decimal) : StringToType(typeName));
                        if (col.DataType == typeof(string)) col.MaxLength = rd.GetInt16(4);
                        if (col.DataType == typeof(char[])) col.ExtendedProperties["Length"] = (int)rd.GetInt16(4);
                        col.AllowDBNull = rd.IsDBNull(5) || rd.GetInt16(5) == 0;
                    }
                }
            }
            if (table.Columns.Count == 0) throw new DataException(DBError.err_unknown_table);

            float count;
            using (FbCommand cmd = new FbCommand("SELECT COUNT(*) FROM " + in_TableName, m_database)) {
                count = Convert.ToSingle(cmd.ExecuteScalar());
            }
            using (FbCommand cmd = new FbCommand("SELECT * FROM " + in_TableName, m_database))
            using (FbDataReader rd = cmd.ExecuteReader()) {
                object[] values = new object[table.Columns.Count];
                while (rd.Read()) {
                    if (in_Progress != null) in_Progress("Loading table " + in_TableName, table.Rows.Count / count);
                    rd.GetValues(values);
                    for (int i = 0; i < values.Length; i++) {
                        // The provider gives CHAR as a space-padded string.
                        if (values[i] is string && table.Columns[i].DataType == typeof(char[]))
                            values[i] = ((string)values[i]).ToCharArray();
                    }
                    table.Rows.Add(values);
                }
            }
            if (in_Progress != null) in_Progress("", 2);
            table.AcceptChanges();
            return table;
        }

        /// <summary>
        /// The indices of a table (those not made by a constraint), with their columns in order.
        /// </summary>
        public DataIndexCollection Indices(string in_TableName) {
            DataIndexCollection indices = new DataIndexCollection();
            using (FbCommand cmd = new FbCommand("SELECT I.RDB$INDEX_NAME, I.RDB$UNIQUE_FLAG, S.RDB$FIELD_NAME"
                + " FROM RDB$INDICES I JOIN RDB$INDEX_SEGMENTS S ON S.RDB$INDEX_NAME = I.RDB$INDEX_NAME"
                + " WHERE I.RDB$RELATION_NAME = @name AND COALESCE(I.RDB$SYSTEM_FLAG, 0) = 0"
                + " AND NOT EXISTS (SELECT 1 FROM RDB$RELATION_CONSTRAINTS C WHERE C.RDB$INDEX_NAME = I.RDB$INDEX_NAME)"
                + " ORDER BY I.RDB$INDEX_NAME, S.RDB$FIELD_POSITION", m_database)) {
                cmd.Parameters.AddWithValue("@name", in_TableName.ToUpper());
                using (FbDataReader rd = cmd.ExecuteReader()) {
                    while (rd.Read()) {
                        string name = rd.GetString(0).Trim();
                        if (indices.Count == 0 || indices[indices.Count - 1].Name != name)
                            indices.Add(new DataIndex(name, new string[0], !rd.IsDBNull(1) && rd.GetInt16(1) == 1));
                        DataIndex idx = indices[indices.Count - 1];
                        string[] columns = idx.Columns;
                        Array.Resize(ref columns, columns.Length + 1);
                        columns[columns.Length - 1] = rd.GetString(2).Trim();
                        idx.Columns = columns;
                    }
                }
            }
            return indices;
        }

        /// <summary>
        /// Writes the whole table, replacing the stored one. The rows go into a temporary table
        /// first, under indices of temporary names (index names are database-wide), so a bad row
        /// or a duplicate key leaves the stored table as it was. Firebird cannot rename a table,
        /// so the real one is then dropped and created again with its indices, and filled from the
        /// temporary one.
        /// </summary>
        public void Save(DataTable in_Table, DataIndex[] in_Indices) {
            m_CurrentTableRealName = in_Table.TableName;
            m_CurrentTableTempName = TempTableName;
            m_NewTable = Array.IndexOf(TableNames, m_CurrentTableRealName.ToUpper()) < 0;

            StringBuilder columns = new StringBuilder(), names = new StringBuilder(), values = new StringBuilder();
            for (int i = 0; i < in_Table.Columns.Count; i++) {
                DataColumn col = in_Table.Columns[i];
                if (i > 0) {
                    columns.Append(", ");
                    names.Append(", ");
                    values.Append(", ");
                }
                columns.Append(col.ColumnName + " " + TypeToString(col.DataType));
                if (col.DataType == typeof(string)) columns.Append("(" + col.MaxLength + ")");
                if (col.DataType == typeof(char[])) columns.Append("(" + col.ExtendedProperties["Length"] + ")");
                if (!col.AllowDBNull) columns.Append(" NOT NULL");
                // Fails harmlessly once the domain exists.
                if (col.DataType == typeof(uint)) Exec(true, "CREATE DOMAIN UINT AS BIGINT");
                names.Append(col.ColumnName);
                values.Append("@p" + i);
            }

            // A save that was cut short may have left the temporary table behind.
            DeleteTable(m_CurrentTableTempName);
            if (Exec(true, "CREATE TABLE " + m_CurrentTableTempName + " (" + columns + ")") != 0)
                throw new DataException(DBError.err_cant_begin_saving);

            // Firebird cannot insert into a table its own transaction created, hence the commit
            // above before this transaction.
            m_transaction = m_database.BeginTransaction();
            string insert = "INSERT INTO " + m_CurrentTableTempName + " (" + names + ") VALUES (" + values + ")";
            for (int i = 0; i < in_Table.Rows.Count; i++) {
                if (Exec(false, insert, in_Table.Rows[i].ItemArray) != 0) {
                    CancelSave();
                    throw new DataException(i, DBError.err_invalid_data_in_record);
                }
            }
            for (int i = 0; i < in_Indices.Length; i++) {
                if (AddIndex(new DataIndex(m_CurrentTableTempName + i, in_Indices[i].Columns, in_Indices[i].Unique)) != DBError.err_no_error)
                    throw new DataException(DBError.err_invalid_data_in_index);
            }
            // Duplicate keys under a unique index are only reported by the commit.
            if (EndTransaction(m_database, 1) != 0) {
                CancelSave();
                throw new DataException(DBError.err_invalid_data_in_index);
            }

            m_transaction = m_database.BeginTransaction();
            bool failed = !m_NewTable && Exec(false, "DROP TABLE " + m_CurrentTableRealName) != 0;
            failed = failed || Exec(false, "CREATE TABLE " + m_CurrentTableRealName + " (" + columns + ")") != 0;
            foreach (DataIndex idx in in_Indices) {
                failed = failed || Exec(false, "CREATE " + (idx.Unique ? "UNIQUE " : "") + "INDEX " + idx.Name
                    + " ON " + m_CurrentTableRealName + " (" + string.Join(", ", idx.Columns) + ")") != 0;
            }
            if (failed || EndTransaction(m_database, 1) != 0) {
                CancelSave();
                throw new DataException(DBError.err_saving_table);
            }
            // If this fails, the rows are left in the temporary table.
            if (Exec(true, "INSERT INTO " + m_CurrentTableRealName + " SELECT * FROM " + m_CurrentTableTempName) != 0)
                throw new DataException(DBError.err_saving_table);
            DeleteTable(m_CurrentTableTempName);
        }

        #endregion

        #region private static methods

        private static string ConnectionString(string file) {
            FbConnectionStringBuilder cs = new FbConnectionStringBuilder();
            cs.ServerType = FbServerType.Embedded;
            cs.ClientLibrary = "libfbclient.so.2";
            cs.UserID = "SYSDBA";
            cs.Database = Path.GetFullPath(file);
            cs.Charset = "UTF8";
            // A pooled connection would keep the file attached after Close.
            cs.Pooling = false;
            return cs.ToString();
        }

        #endregion

        #region private instance methods

        /// <summary>
        /// Runs a statement, with in_Values as its parameters @p0, @p1... in_Commit true runs it
        /// in a transaction of its own, false in the open save transaction. Returns 0 on success,
        /// nonzero on any error; never throws.
        /// </summary>
        private int Exec(bool in_Commit, string in_Sql, params object[] in_Values) {
            try {
                using (FbCommand cmd = new FbCommand(in_Sql, m_database, in_Commit ? null : m_transaction)) {
                    for (int i = 0; i < in_Values.Length; i++) {
                        object value = in_Values[i];
                        // The provider takes neither char[] nor a UInt32 above Int32.MaxValue.
                        if (value is char[]) value = new string((char[])value);
                        if (value is uint) value = (long)(uint)value;
                        cmd.Parameters.AddWithValue("@p" + i, value);
                    }
                    cmd.ExecuteNonQuery();
                }
            } catch (Exception) {
                return (int)DBError.err_execute_query;
            }
            return 0;
        }

        /// <summary>
        /// Ends the save transaction of in_Database: in_Commit 0 rolls it back, any other value
        /// commits it. A failed commit is rolled back and gives a nonzero result.
        /// </summary>
        private int EndTransaction(FbConnection in_Database, int in_Commit) {
            if (m_transaction == null) return 0;
            int result = 0;
            try {
                if (in_Commit != 0) m_transaction.Commit();
                else m_transaction.Rollback();
            } catch (FbException) {
                result = (int)DBError.err_database_error;
                m_transaction.Rollback();
            }
            m_transaction.Dispose();
            m_transaction = null;
            return result;
        }

        #endregion
    }
}
