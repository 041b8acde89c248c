// Stand-in for Crystal Reports, written for this project. It holds only the members that the
// project's code calls (093 EvmeRen: the report classes, frmReport, CCrystalUtils), under the names
// the callers spell. A report has no layout here (the .rpt files are not in the repository): it is
// its data, a DataSet handed in by SetDataSource or read from a database file by SetDatabaseLogon,
// and its parameter values. The viewer shows the parameters above one grid per table of the data,
// sorted on the report's first sort field.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Drawing.Printing;
using System.Text;
using System.Windows.Forms;
using CrystalDecisions.Shared;

namespace CrystalDecisions.Shared
{
    public enum SortDirection { AscendingOrder = 0, DescendingOrder = 1 }

    public interface IParameterField
    {
        string Name { get; }
        object CurrentValues { get; set; }
    }

    public class ParameterField : IParameterField
    {
        public string Name { get; set; }
        public object CurrentValues { get; set; }
    }

    // A copy of the report's parameters as they stood when it was read.
    public class ParameterFields : IEnumerable
    {
        readonly List<ParameterField> list;
        internal ParameterFields(List<ParameterField> list) { this.list = list; }
        public int Count { get { return list.Count; } }
        public ParameterField this[int index] { get { return list[index]; } }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    // Named only by the report classes' toolbox attribute.
    public class ExportOptions { }

    public class RequestContext { }
}

namespace CrystalDecisions.ReportSource
{
    using CrystalDecisions.CrystalReports.Engine;

    public interface ICachedReport
    {
        bool IsCacheable { get; set; }
        bool ShareDBLogonInfo { get; set; }
        TimeSpan CacheTimeOut { get; set; }
        ReportDocument CreateReport();
        string GetCustomizedCacheKey(RequestContext request);
    }

    public static class CachedReportConstants
    {
        public static readonly TimeSpan DEFAULT_TIMEOUT = TimeSpan.FromHours(1);
    }
}

namespace CrystalDecisions.CrystalReports.Engine
{
    public class ReportDocument : Component
    {
        DataSet data = new DataSet();
        readonly List<ParameterField> parameters = new List<ParameterField>();
        string logonServer;
        DataDefinition dataDefinition;
        ReportDefinition reportDefinition;

        public virtual string ResourceName { get; set; }
        public virtual string FullResourceName { get; set; }
        public virtual bool NewGenerator { get; set; }

        // The report's data as the viewer shows it.
        public DataSet DataSource { get { return data; } }

        public DataDefinition DataDefinition { get { return dataDefinition ?? (dataDefinition = new DataDefinition(this)); } }
        public ReportDefinition ReportDefinition { get { return reportDefinition ?? (reportDefinition = new ReportDefinition()); } }
        public ReportDatabase Database { get { return new ReportDatabase(data); } }

        public ParameterFields ParameterFields
        {
            get
            {
                var copy = new List<ParameterField>();
                foreach (var p in parameters) copy.Add(new ParameterField { Name = p.Name, CurrentValues = p.CurrentValues });
                return new ParameterFields(copy);
            }
        }

        internal List<ParameterField> Parameters { get { return parameters; } }

        public void SetDataSource(DataSet dataSet) { data = dataSet ?? new DataSet(); }

        public void SetParameterValue(string name, object val)
        {
            var p = parameters.Find(x => string.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase));
            if (p == null) parameters.Add(p = new ParameterField { Name = name });
            p.CurrentValues = val;
        }

        // The report reads its tables from the database file at server (an Access file, which the DAO
        // stand-in opens), every table of it.
        public void SetDatabaseLogon(string user, string password, string server, string database)
        {
            logonServer = server;
            Refresh();
        }

        // Reads the data again from the database it logged on to; data handed in stays as it is.
        public void Refresh()
        {
            if (string.IsNullOrEmpty(logonServer)) return;
            var ds = new DataSet();
            var db = new dao.DBEngine().OpenDatabase(logonServer, false, true);
            try
            {
                foreach (dao.TableDef t in db.TableDefs)
                {
                    var table = ds.Tables.Add(t.Name);
                    var rs = db.OpenRecordset("SELECT * FROM [" + t.Name + "]", dao.RecordsetTypeEnum.dbOpenSnapshot);
                    foreach (dao.Field f in rs.Fields) table.Columns.Add(f.Name, typeof(object));
                    while (!rs.EOF)
                    {
                        var row = table.NewRow();
                        for (int i = 0; i < rs.Fields.Count; i++) row[i] = rs.Fields[i].Value ?? DBNull.Value;
                        table.Rows.Add(row);
                        rs.MoveNext();
                    }
                    rs.Close();
                }
            }
            finally { db.Close(); }
            data = ds;
        }

        // The report as plain text: its parameters, then each table's rows.
        public string ToText()
        {
            var sb = new StringBuilder();
            foreach (var p in parameters) sb.AppendLine(p.Name + ": " + p.CurrentValues);
            foreach (DataTable t in data.Tables)
            {
                sb.AppendLine().AppendLine(t.TableName);
                var cols = new List<string>();
                foreach (DataColumn c in t.Columns) cols.Add(c.ColumnName);
                sb.AppendLine(string.Join("\t", cols));
                foreach (DataRowView r in DataDefinition.SortFields[0].View(t))
                    sb.AppendLine(string.Join("\t", Array.ConvertAll(r.Row.ItemArray, Convert.ToString)));
            }
            return sb.ToString();
        }

        public void PrintToPrinter(int nCopies, bool collated, int startPageN, int endPageN)
        {
            var lines = ToText().Split('\n');
            int next = 0;
            using (var doc = new PrintDocument())
            {
                doc.PrinterSettings.Copies = (short)Math.Max(1, nCopies);
                doc.PrinterSettings.Collate = collated;
                doc.PrintPage += (s, e) =>
                {
                    using (var font = new Font(FontFamily.GenericMonospace, 8))
                    {
                        float y = e.MarginBounds.Top, h = font.GetHeight(e.Graphics);
                        while (next < lines.Length && y + h <= e.MarginBounds.Bottom)
                        {
                            e.Graphics.DrawString(lines[next++].TrimEnd('\r'), font, Brushes.Black, e.MarginBounds.Left, y);
                            y += h;
                        }
                    }
                    e.HasMorePages = next < lines.Length;
                };
                doc.Print();
            }
        }
    }

    public class ReportClass : ReportDocument { }

    public class Section
    {
        public string Name { get; set; }
    }

    public class Sections : IEnumerable
    {
        readonly List<Section> list = new List<Section>();
        public int Count { get { return list.Count; } }
        public Section this[int index] { get { return list[index]; } }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public class ReportDefinition
    {
        readonly Sections sections = new Sections();
        public Sections Sections { get { return sections; } }
    }

    public class DataDefinition
    {
        readonly ReportDocument report;
        readonly SortFields sortFields = new SortFields();
        internal DataDefinition(ReportDocument report) { this.report = report; }
        public SortFields SortFields { get { return sortFields; } }
        public ParameterFieldDefinitions ParameterFields { get { return new ParameterFieldDefinitions(report.Parameters); } }
    }

    public class ParameterFieldDefinitions : IEnumerable
    {
        readonly List<ParameterField> list;
        internal ParameterFieldDefinitions(List<ParameterField> list) { this.list = list; }
        public int Count { get { return list.Count; } }
        public IParameterField this[int index] { get { return list[index]; } }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    // One sort field, on no field until one is set.
    public class SortFields : IEnumerable
    {
        readonly List<SortField> list = new List<SortField> { new SortField() };
        public int Count { get { return list.Count; } }
        public SortField this[int index] { get { return list[index]; } }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public class SortField
    {
        public DatabaseFieldDefinition Field { get; set; }
        public SortDirection SortDirection { get; set; }

        // The table's rows in this sort's order (as they are where it sorts on another table's field).
        internal DataView View(DataTable table)
        {
            var v = new DataView(table);
            if (Field != null && Field.TableName == table.TableName && table.Columns.Contains(Field.Name))
                v.Sort = "[" + Field.Name + "]" + (SortDirection == SortDirection.DescendingOrder ? " DESC" : "");
            return v;
        }
    }

    public class DatabaseFieldDefinition
    {
        public string Name { get; internal set; }
        public string TableName { get; internal set; }
    }

    // The report's tables (named apart from DAO's Database, which the report code imports as well).
    public class ReportDatabase
    {
        readonly DataSet data;
        internal ReportDatabase(DataSet data) { this.data = data; }
        public Tables Tables { get { return new Tables(data); } }
    }

    public class Tables : IEnumerable
    {
        readonly List<Table> list = new List<Table>();
        internal Tables(DataSet data) { foreach (DataTable t in data.Tables) list.Add(new Table(t)); }
        public int Count { get { return list.Count; } }
        public Table this[int index] { get { return list[index]; } }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public class Table
    {
        readonly DataTable table;
        internal Table(DataTable table) { this.table = table; }
        public string Name { get { return table.TableName; } }
        public DatabaseFieldDefinitions Fields { get { return new DatabaseFieldDefinitions(table); } }
    }

    public class DatabaseFieldDefinitions
    {
        readonly DataTable table;
        internal DatabaseFieldDefinitions(DataTable table) { this.table = table; }
        public int Count { get { return table.Columns.Count; } }
        public DatabaseFieldDefinition this[string name]
        {
            get
            {
                if (!table.Columns.Contains(name)) throw new ArgumentException("Invalid field name: " + name);
                return new DatabaseFieldDefinition { Name = table.Columns[name].ColumnName, TableName = table.TableName };
            }
        }
    }
}

namespace CrystalDecisions.Windows.Forms
{
    using CrystalDecisions.CrystalReports.Engine;

    // Shows a report: its parameters, then one tab with a grid per table of its data.
    public class CrystalReportViewer : UserControl
    {
        readonly Label header = new Label { Dock = DockStyle.Top, AutoSize = true, Padding = new Padding(4) };
        readonly TabControl tables = new TabControl { Dock = DockStyle.Fill };
        object source;

        public CrystalReportViewer()
        {
            Controls.Add(tables);
            Controls.Add(header);
        }

        public int ActiveViewIndex { get; set; }
        public bool DisplayGroupTree { get; set; }
        public string SelectionFormula { get; set; }
        public bool ShowGroupTreeButton { get; set; }
        public bool ShowRefreshButton { get; set; }
        public string ViewTimeSelectionFormula { get; set; }
        public bool EnableDrillDown { get; set; }

        public object ReportSource
        {
            get { return source; }
            set { source = value; ShowReport(value as ReportDocument); }
        }

        void ShowReport(ReportDocument report)
        {
            tables.TabPages.Clear();
            header.Text = "";
            if (report == null) return;
            var sb = new StringBuilder();
            foreach (ParameterField p in report.ParameterFields) sb.AppendLine(p.Name + ": " + p.CurrentValues);
            header.Text = sb.ToString().TrimEnd();
            foreach (DataTable t in report.DataSource.Tables)
            {
                var page = new TabPage(t.TableName);
                var grid = new DataGridView
                {
                    Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false, AllowUserToDeleteRows = false,
                    DataSource = report.DataDefinition.SortFields[0].View(t)
                };
                page.Controls.Add(grid);
                tables.TabPages.Add(page);
            }
        }
    }
}
