using System.Data;

namespace BelleTo.Rcp
{
    /// <summary>
    /// The tags seen: Table holds one row (column EPC) per tag, for a list to bind;
    /// InventoryTags counts the tags listed, AllTags every report.
    /// </summary>
    public class TagsTable
    {
        public DataTable Table { get; } = new DataTable("Tags");
        public int AllTags { get; private set; }
        public int InventoryTags { get { return Table.Rows.Count; } }

        public TagsTable()
        {
            Table.PrimaryKey = new[] { Table.Columns.Add("EPC", typeof(string)) };
        }

        public void TagsTableInsert(TagInfo tag)
        {
            AllTags++;
            if (Table.Rows.Find(tag.EPC) == null) Table.Rows.Add(tag.EPC);
        }

        public void Clear()
        {
            Table.Rows.Clear();
            AllTags = 0;
        }
    }
}
