// Stand-in for the report engine (CrystalDecisions): the report viewer, a plain control that draws nothing. It pages
// through the pages of its report's plain document, and it raises ClickPage never, since there is no page to click.
using System;
using System.Windows.Forms;
using CrystalDecisions.CrystalReports.Engine;
using CrystalDecisions.Shared;

namespace CrystalDecisions.Windows.Forms
{
    public enum ToolPanelViewType { None }

    public class CrystalReportViewer : Control
    {
        int page = 1;

        public object ReportSource { get; set; }
        public int ActiveViewIndex { get; set; }
        public BorderStyle BorderStyle { get; set; }
        public bool DisplayBackgroundEdge { get; set; } = true;
        public bool ShowParameterPanelButton { get; set; } = true;
        public bool ShowRefreshButton { get; set; } = true;
        public ToolPanelViewType ToolPanelView { get; set; }
        public string SelectionFormula { get; set; } = "";
        public string ViewTimeSelectionFormula { get; set; } = "";

#pragma warning disable CS0067
        public event PageMouseEventHandler ClickPage;
#pragma warning restore CS0067

        public void ShowFirstPage() => page = 1;

        public void ShowLastPage() =>
            page = ReportSource is ReportDocument report ? report.FormatEngine.GetLastPageNumber(new PageRequestContext()) : 1;

        public int GetCurrentPageNumber() => page;
    }

    public class PageView : Control { }

    public delegate void PageMouseEventHandler(object sender, PageMouseEventArgs e);

    public class PageMouseEventArgs : EventArgs
    {
        public ObjectInfo ObjectInfo { get; } = new ObjectInfo();
        public bool Handled { get; set; }
    }

    public class ObjectInfo
    {
        public string Hyperlink { get; set; }
    }
}
