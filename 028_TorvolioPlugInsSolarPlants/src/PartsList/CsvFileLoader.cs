using System;
using System.Data;
using System.IO;
using System.Text;

namespace Torvolio.PlugIns.SolarPlants.PartsList
{
    /// <summary>
    /// Reads an article table written as text: the first line holds the column names, every further
    /// line one row, the cells separated by ';' (the system's ANSI code page, as the article lists are
    /// saved). All cells are text; cells a short line lacks stay empty, cells past the last column are
    /// dropped.
    /// </summary>
    internal class CsvFileLoader
    {
        private readonly string fileName;

        public CsvFileLoader(string fileName)
        {
            this.fileName = fileName;
        }

        public DataTable Load()
        {
            DataTable dataTable = new DataTable();
            using (StreamReader reader = new StreamReader(this.fileName, Encoding.Default))
            {
                string line = reader.ReadLine();
                if (line == null)
                {
                    return dataTable;
                }
                foreach (string name in line.Split(';'))
                {
                    DataColumn column = new DataColumn(name, typeof(string));
                    column.DefaultValue = string.Empty;
                    // Two columns of one name keep their places under a numbered name.
                    if (dataTable.Columns.Contains(name))
                    {
                        column.ColumnName = name + "_" + dataTable.Columns.Count;
                    }
                    dataTable.Columns.Add(column);
                }
                while ((line = reader.ReadLine()) != null)
                {
                    string[] cells = line.Split(';');
                    DataRow row = dataTable.NewRow();
                    for (int i = 0; i < cells.Length && i < dataTable.Columns.Count; i++)
                    {
                        row[i] = cells[i];
                    }
                    dataTable.Rows.Add(row);
                }
            }
            return dataTable;
        }
    }
}
