// Stand-in for the report engine (CrystalDecisions): a report document. No renderer is rebuilt and no .rpt file is
// read, so a report's definition is whatever its callers name: a parameter exists once it is set or named, a
// section or report object once it is reached by name or position (all sections sit in one detail area). A report
// keeps the data source and the parameter values it is given, and exports them as a plain PDF (PlainDocument.cs):
// its name, its parameters and the rows of each table. Its page count is that document's.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Linq;
using CrystalDecisions.Shared;

namespace CrystalDecisions.CrystalReports.Engine
{
    public class ReportDocument : Component
    {
        string file;
        internal List<DataTable> Tables = new List<DataTable>();

        public ReportDefinition ReportDefinition { get; } = new ReportDefinition();
        public DataDefinition DataDefinition { get; } = new DataDefinition();
        public FormatEngine FormatEngine => new FormatEngine(this);
        public List<IConnectionInfo> DataSourceConnections { get; } = new List<IConnectionInfo>();
        public List<ReportDocument> Subreports { get; } = new List<ReportDocument>();
        public bool IsSubreport => false;

        /// <summary>The records of the report: the rows of its first table, columns named "Table.Column".</summary>
        public Rows Rows => new Rows(Tables.FirstOrDefault());

        internal virtual string Name => file != null ? Path.GetFileNameWithoutExtension(file) : GetType().Name;

        /// <summary>A report file saved with one database connection, which the caller may point elsewhere.</summary>
        public void Load(string filename)
        {
            if (!File.Exists(filename)) throw new FileNotFoundException("Load report failed: the file does not exist.", filename);
            file = filename;
            DataSourceConnections.Clear();
            DataSourceConnections.Add(new ConnectionInfo());
        }

        public void SetDataSource(DataSet dataSet) => Tables = dataSet.Tables.Cast<DataTable>().ToList();

        public void SetDataSource(DataTable dataTable) => Tables = new List<DataTable> { dataTable };

        /// <summary>A list of objects: one row each, a column for each public property.</summary>
        public void SetDataSource(IEnumerable enumerable)
        {
            var items = enumerable.Cast<object>().ToList();
            var type = enumerable.GetType().GetInterfaces().Concat(new[] { enumerable.GetType() })
                .Where(i => i.IsGenericType && i.GetGenericTypeDefinition() == typeof(IEnumerable<>))
                .Select(i => i.GetGenericArguments()[0]).FirstOrDefault() ?? items.FirstOrDefault()?.GetType() ?? typeof(object);
            var properties = type.GetProperties().Where(p => p.CanRead && p.GetIndexParameters().Length == 0).ToList();
            var table = new DataTable(type.Name);
            foreach (var p in properties)
                table.Columns.Add(p.Name, Nullable.GetUnderlyingType(p.PropertyType) ?? p.PropertyType);
            foreach (var item in items)
                table.Rows.Add(properties.Select(p => p.GetValue(item) ?? DBNull.Value).ToArray());
            Tables = new List<DataTable> { table };
        }

        public void SetParameterValue(string name, object value) => DataDefinition.ParameterFields[name].Value = value;

        public void ExportToDisk(ExportFormatType formatType, string fileName)
        {
            using (var stream = File.Create(fileName)) PlainDocument.Render(this).Save(stream, false);
        }

        public Stream ExportToStream(ExportFormatType formatType)
        {
            var stream = new MemoryStream();
            PlainDocument.Render(this).Save(stream, false);
            stream.Position = 0;
            return stream;
        }
    }

    /// <summary>
    /// Base of the report classes generated from .rpt files. The embedded .rpt that FullResourceName names is not read
    /// (no .rpt is in the project): the report is named after ResourceName, and it takes any parameter set on it.
    /// </summary>
    public class ReportClass : ReportDocument
    {
        public virtual string ResourceName { get; set; } = "";
        public virtual bool NewGenerator { get; set; }
        public virtual string FullResourceName { get; set; } = "";

        internal override string Name => string.IsNullOrEmpty(ResourceName) ? GetType().Name : Path.GetFileNameWithoutExtension(ResourceName);
    }

    public class FormatEngine
    {
        readonly ReportDocument report;

        internal FormatEngine(ReportDocument report) => this.report = report;

        public int GetLastPageNumber(ReportPageRequestContext reqContext) => PlainDocument.Render(report).PageCount;
    }

    public class Rows
    {
        internal Rows(DataTable table)
        {
            var view = table?.Copy() ?? new DataTable();
            foreach (DataColumn column in view.Columns) column.ColumnName = table.TableName + "." + column.ColumnName;
            DataView = new DataView(view);
        }

        public DataView DataView { get; }
        public int Count => DataView.Count;
    }

    public class DataDefinition
    {
        public ParameterFieldDefinitions ParameterFields { get; } = new ParameterFieldDefinitions();
    }

    public class ParameterFieldDefinitions : IEnumerable<ParameterFieldDefinition>
    {
        readonly List<ParameterFieldDefinition> list = new List<ParameterFieldDefinition>();

        public ParameterFieldDefinition this[int index] => list[index];

        public ParameterFieldDefinition this[string name] => Named(list, name, p => p.Name, () => new ParameterFieldDefinition(name));

        public IEnumerator<ParameterFieldDefinition> GetEnumerator() => list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();

        internal static T Named<T>(List<T> list, string name, Func<T, string> nameOf, Func<T> create) where T : class
        {
            var item = list.FirstOrDefault(i => string.Equals(nameOf(i), name, StringComparison.OrdinalIgnoreCase));
            if (item == null) list.Add(item = create());
            return item;
        }
    }

    public class ParameterFieldDefinition : IParameterField
    {
        internal ParameterFieldDefinition(string name) => Name = name;

        public string Name { get; }
        internal object Value { get; set; }
    }

    public class ReportDefinition
    {
        readonly Area detail = new Area();

        public Sections Sections => detail.Sections;
        public IEnumerable<Area> Areas => Sections.Any() ? new[] { detail } : new Area[0];
        public ReportObjects ReportObjects { get; } = new ReportObjects();
    }

    public class Area
    {
        public AreaSectionKind Kind => AreaSectionKind.Detail;
        public AreaFormat AreaFormat { get; } = new AreaFormat();
        public Sections Sections { get; } = new Sections();
    }

    public class AreaFormat
    {
        public bool EnableHideForDrillDown { get; set; }
    }

    public class Sections : IEnumerable<Section>
    {
        readonly List<Section> list = new List<Section>();

        public Section this[int index]
        {
            get
            {
                while (list.Count <= index) list.Add(new Section("Section" + (list.Count + 1)));
                return list[index];
            }
        }

        public Section this[string name] => ParameterFieldDefinitions.Named(list, name, s => s.Name, () => new Section(name));

        // A copy, so that a caller may reach further sections while it walks these.
        public IEnumerator<Section> GetEnumerator() => list.ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class Section
    {
        internal Section(string name) => Name = name;

        public string Name { get; }
    }

    public class ReportObjects
    {
        readonly List<ReportObject> list = new List<ReportObject>();

        public ReportObject this[string name] => ParameterFieldDefinitions.Named(list, name, o => o.Name, () => new ReportObject(name));
    }

    public class ReportObject
    {
        internal ReportObject(string name) => Name = name;

        public string Name { get; }
        public int Width { get; set; }
        public ObjectFormat ObjectFormat { get; } = new ObjectFormat();
    }

    public class ObjectFormat
    {
        public bool EnableSuppress { get; set; }
    }
}
