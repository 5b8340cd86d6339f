using System;
using System.ComponentModel;

namespace Evvono.ComponentModel.Design {
    /// <summary>
    /// Type converter for the columns of an index
    /// </summary>
    public class ColumnConverter : TypeConverter
    {

        #region Public methods
        public ColumnConverter() {
        }

        /// <summary>
        /// Shows the columns as "A, B".
        /// </summary>
        public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destinationType) {
            if (destinationType == typeof(string) && value is string[]) return string.Join(", ", (string[])value);
            return base.ConvertTo(context, culture, value, destinationType);
        }
        #endregion
    }

}
