/*
 * Saves a DataTable with one column of each supported type, a null-filled row and two indices
 * through GAuthoring. It then reopens the file in a new GAuthoring and checks that the columns,
 * rows and indices come back as they were saved.
 */
using System;
using System.Data;
using System.IO;
using Evvono.Collections;
using Evvono.Data;
using Xunit;

public class GAuthoringTests
{
    /// <summary>
    /// Any .gdb file left by an earlier run is deleted so that Create starts from an empty file.
    /// The directory is created first because File.Delete does not throw on a missing file but does
    /// throw on a missing directory.
    /// </summary>
    static string NewFile(string name)
    {
        string dir = Path.Combine(Path.GetTempPath(), "gauthoring-tests");
        Directory.CreateDirectory(dir);
        File.Delete(Path.Combine(dir, name + ".gdb"));
        return Path.Combine(dir, name + ".gdb");
    }

    // ITEMS: a column of each type, the CHAR one 4 long and NOT NULL.
    static DataTable Items()
    {
        DataTable t = new DataTable("ITEMS");
        // Both CODE values, "SWRD" and "AXE " with its trailing space, are exactly 4 characters
        // long.
        t.Columns.Add("CODE", typeof(char[])).ExtendedProperties["Length"] = 4;
        t.Columns["CODE"].AllowDBNull = false;
        t.Columns.Add("QTY", typeof(short));
        t.Columns.Add("ID", typeof(int));
        t.Columns.Add("RATE", typeof(float));
        t.Columns.Add("WEIGHT", typeof(double));
        t.Columns.Add("MADE", typeof(DateTime));
        t.Columns.Add("NAME", typeof(string)).MaxLength = 20;
        t.Columns.Add("PRICE", typeof(decimal));
        t.Columns.Add("TEXTID", typeof(uint));
        // The value 4000000000 is above int.MaxValue, so it round-trips only if TEXTID keeps its
        // unsigned type. "Épée" checks characters outside ASCII.
        t.Rows.Add("SWRD".ToCharArray(), (short)3, 1, 1.5f, 2.25, new DateTime(2004, 5, 6, 7, 8, 9), "Épée", 12.75m, 4000000000u);
        // Every column except CODE, which is NOT NULL, and ID is null here, so each type's null
        // handling is tested.
        t.Rows.Add("AXE ".ToCharArray(), DBNull.Value, 2, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value);
        return t;
    }

    static DataIndex[] ItemsIndices()
    {
        // The test covers one unique single-column index and one non-unique two-column index.
        return new DataIndex[] { new DataIndex("IX_ID", new string[] { "ID" }, true), new DataIndex("IX_NAME", new string[] { "NAME", "QTY" }, false) };
    }

    static void AssertSameRows(DataTable expected, DataTable actual)
    {
        Assert.Equal(expected.Rows.Count, actual.Rows.Count);
        for (int r = 0; r < expected.Rows.Count; r++)
            Assert.Equal(expected.Rows[r].ItemArray, actual.Rows[r].ItemArray);
    }

    [Fact]
    public void ATableSavedAndReopenedComesBackWithItsColumnsRowsAndIndices()
    {
        string file = NewFile("roundtrip");
        GAuthoring db = GAuthoring.Create(file);
        db.Save(Items(), ItemsIndices());
        // __dtor is called before a second GAuthoring opens the same file.
        db.__dtor();

        db = new GAuthoring(file);
        Assert.Equal(new string[] { "ITEMS" }, db.TableNames);
        float last = 0;
        // Only the last progress value passed to the callback is kept. The test needs it to be
        // above 1, so progress reported only as fractions up to 1 would fail.
        DataTable t = db.Table("ITEMS", (text, p) => last = p);
        Assert.True(last > 1);
        DataTable expected = Items();
        Assert.Equal("ITEMS", t.TableName);
        // Columns are looked up by name, so their order is not checked; only their count is
        // checked, after the loop.
        foreach (DataColumn c in expected.Columns) {
            DataColumn a = t.Columns[c.ColumnName];
            Assert.Equal(c.DataType, a.DataType);
            // NAME must keep 20, and the other columns the DataColumn default of -1.
            Assert.Equal(c.MaxLength, a.MaxLength);
            Assert.Equal(c.ExtendedProperties["Length"], a.ExtendedProperties["Length"]);
            Assert.Equal(c.AllowDBNull, a.AllowDBNull);
        }
        Assert.Equal(expected.Columns.Count, t.Columns.Count);
        AssertSameRows(expected, t);

        DataIndexCollection ix = db.Indices("ITEMS");
        // The indices must come back in the order they were saved, with IX_ID first.
        Assert.Equal(2, ix.Count);
        Assert.Equal("IX_ID", ix[0].Name);
        Assert.True(ix[0].Unique);
        Assert.Equal(new string[] { "NAME", "QTY" }, ix[1].Columns);
        Assert.False(ix[1].Unique);
        db.__dtor();
    }
}
