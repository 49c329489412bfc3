// Stand-in for Microsoft.Reporting.WinForms (ReportViewer): a named data source of a local report. The value is
// a list, a BindingSource, a DataTable or any other enumerable of records.
using System.Collections.ObjectModel;

namespace Microsoft.Reporting.WinForms
{
    public class ReportDataSource
    {
        public ReportDataSource() { }

        public ReportDataSource(string name, object dataSourceValue)
        {
            Name = name;
            Value = dataSourceValue;
        }

        /// <summary>Matches the name of a data set in the report definition.</summary>
        public string Name { get; set; }

        public object Value { get; set; }
    }

    public class ReportDataSourceCollection : Collection<ReportDataSource> { }
}
