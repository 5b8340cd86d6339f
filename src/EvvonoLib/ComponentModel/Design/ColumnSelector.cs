/*
 * Supplies the property-grid drop-down that edits a string array of column names, such as
 * DataIndex.Columns. The pool of columns comes from a static property that callers set before
 * editing. EditValue fills a ColumnSelectorForm from that pool and from the current value, shows
 * it through the editor service, and reads back the checked names.
 */
using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Windows.Forms.Design;
using System.Data;

namespace Evvono.ComponentModel.Design {
    /// <summary>
    /// Type editor for selecting columns from a DataColumnCollection
    /// </summary>
    public class ColumnSelector : UITypeEditor {

        #region "Public Instance Declarations"
        /// <summary>
        /// Static, so one pool serves every editor instance; while it is null, EditValue hands the
        /// value back unchanged.
        /// </summary>
        private static DataColumnCollection _AvailableColumns = null;
        public static DataColumnCollection AvailableColumns {
            get {
                return _AvailableColumns;
            }
            set {
                _AvailableColumns = value;
            }
        }

        #endregion

        #region "Public Instance Methods"

        public override System.Drawing.Design.UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
        {
            return UITypeEditorEditStyle.DropDown;
        }

        public override bool GetPaintValueSupported(ITypeDescriptorContext context)
        {
            return false;
        }

        /// <summary>
        /// Drops down the columns: those of the index first, checked and in their order, then the
        /// other AvailableColumns. Gives back the checked names in the order of the list.
        /// </summary>
        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            IWindowsFormsEditorService service = provider == null ? null : (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));
            if (service == null || _AvailableColumns == null) return value;
            // A null or non-array value starts with nothing checked. Example: value {"B","A"} with
            // columns A, B, C lists B and A checked, then C unchecked; checking C returns
            // {"B","A","C"}.
            string[] columns = value as string[] ?? new string[0];
            ColumnSelectorForm form = new ColumnSelectorForm();
            foreach (string column in columns) form.ColumnList.Items.Add(column, true);
            foreach (DataColumn column in _AvailableColumns)
                if (Array.IndexOf(columns, column.ColumnName) < 0) form.ColumnList.Items.Add(column.ColumnName, false);
            service.DropDownControl(form);
            // Whatever is checked when the drop-down closes is returned, as there is no separate
            // cancel path.
            columns = new string[form.ColumnList.CheckedItems.Count];
            form.ColumnList.CheckedItems.CopyTo(columns, 0);
            return columns;
        }

        #endregion
    }
}
