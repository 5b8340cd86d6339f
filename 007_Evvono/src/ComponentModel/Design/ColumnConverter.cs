using System;
using System.ComponentModel;

namespace Evvono.ComponentModel.Design {
    /// <summary>
    /// Type converter for the columns of an index
    /// </summary>
    public class ColumnConverter : TypeConverter
    {

        #region Public methods
        /// <summary>
        /// Adds no conversions of its own, so TypeConverter's default behaviour applies.
        /// </summary>
        public ColumnConverter() {
        }
        #endregion
    }

}
