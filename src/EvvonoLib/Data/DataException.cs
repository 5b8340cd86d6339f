/*
 * Exception that carries a DBError code and, when known, the row it concerns.
 */
using System;

namespace Evvono.Data {

    /// <summary>
    /// Thrown when there is a data error
    /// </summary>
    public class DataException
     :
      // Inherits
      System.ApplicationException {
        private int _rowID;
        private DBError _errorState;
        public DataException(int RowID, DBError ErrorState) {
            _rowID = RowID;
            _errorState = ErrorState;
        }

        public DataException(DBError ErrorState) {
            // -1 marks that no particular row is involved.
            _rowID = -1;
            _errorState = ErrorState;
        }

        public int RowId {
            get {
                return _rowID;
            }
        }

        public DBError ErrorState {
            get {
                return _errorState;
            }
        }
    }
}
