// Stand-in for the drawing database's linetype table (the CAD's, not shipped here): the linetypes
// every drawing has (ByBlock, ByLayer, Continuous), which the host's linetype dialog offers.
using System.Collections.Generic;
using System.Runtime.CompilerServices;

namespace EvnoTec.ZaldeLix.DatabaseServices
{
    public sealed class LinetypeTableRecord : DBObject
    {
        public string Name { get; set; }
    }

    public static class LinetypeTable
    {
        private static readonly ConditionalWeakTable<Database, List<LinetypeTableRecord>> s_tables =
            new ConditionalWeakTable<Database, List<LinetypeTableRecord>>();

        /// <summary>The drawing's linetype records, made in the database when first asked for.</summary>
        public static IList<LinetypeTableRecord> Records(Database db) => s_tables.GetValue(db, d =>
        {
            List<LinetypeTableRecord> records = new List<LinetypeTableRecord>();
            foreach (string name in new[] { "ByBlock", "ByLayer", "Continuous" })
            {
                LinetypeTableRecord record = new LinetypeTableRecord { Name = name };
                d.AddObject(record, ObjectId.Null);
                records.Add(record);
            }
            return records;
        });
    }
}
