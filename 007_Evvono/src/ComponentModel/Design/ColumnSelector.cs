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
        /// Static, so every editor instance and every index being edited shares one column set.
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

        /// <summary>
        /// The editor opens as a drop-down below the property rather than as a modal dialog.
        /// </summary>
        public override System.Drawing.Design.UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
        {
            return UITypeEditorEditStyle.DropDown;
        }

        /// <summary>
        /// No preview is painted next to the value in the property grid.
        /// </summary>
        public override bool GetPaintValueSupported(ITypeDescriptorContext context)
        {
            return false;
        }

        #endregion
    }
}
