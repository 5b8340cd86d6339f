/*
 * Numeric error codes for data operations, with zero meaning no error.
 */
namespace Evvono.Data {
    public enum DBError {
        err_saving_table = 9,
        err_cant_begin_saving = 8,
        err_execute_query = 7,
        err_unknown_table = 6,
        err_invalid_data_in_index = 5,
        err_invalid_data_in_record = 4,
        err_internal_error = 3,
        err_unknown = 2,
        err_database_error = 1,
        err_no_error = 0,
        // The names the DB editor reads.
        DBInvalidField = err_invalid_data_in_record,
        /// <summary>
        /// Shares value 5, which GAuthoring.AddIndex returns when its CREATE INDEX fails.
        /// </summary>
        DBDupplicateEntry = err_invalid_data_in_index,
        UpdateFailure = err_unknown_table
    }
}
