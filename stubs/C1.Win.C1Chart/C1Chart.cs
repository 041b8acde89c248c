// Stand-in for ComponentOne's C1.Win.C1Chart chart control, written for this project. It holds only the
// members that the project's code calls (080's equity curve: one chart group whose series are lists of
// X and Y values, the axes' settings, the footer), under the names the callers spell; the control
// draws each series as a line over its plot area with GDI+.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace C1.Win.C1Chart
{
    public enum FormatEnum { NumericGeneral, NumericCurrency, DateShort }
    public enum SymbolShapeEnum { None, Dot, Box }
    public enum LinePatternEnum { None, Solid, Dash, Dot }

    public class C1Chart : Control, ISupportInitialize
    {
        public C1Chart()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint | ControlStyles.SupportsTransparentBackColor, true);
            BackColor = SystemColors.Window;
            ChartGroups = new ChartGroupsCollection(this);
        }

        /// <summary>The designer's saved layout (kept, not read).</summary>
        public string PropBag { get; set; }

        public BorderStyle BorderStyle { get; set; }

        public Interaction Interaction { get; } = new Interaction();

        public Title Footer { get; } = new Title();

        public Area ChartArea { get; } = new Area();

        public ChartGroupsCollection ChartGroups { get; }

        public void BeginInit() { }

        public void EndInit() { }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Rectangle plot = ClientRectangle;
            plot.Inflate(-24, -24);
            if (plot.Width <= 0 || plot.Height <= 0) return;
            e.Graphics.DrawRectangle(SystemPens.ControlDark, plot);
            List<ChartDataSeries> series = ChartGroups[0].ChartData.SeriesList.Cast<ChartDataSeries>().Where(s => s.X.Length > 1 && s.Y.Length > 1).ToList();
            if (series.Count == 0) return;
            double xMin = series.Min(s => s.X.Values.Min()), xMax = series.Max(s => s.X.Values.Max());
            double yMin = series.Min(s => s.Y.Values.Min()), yMax = series.Max(s => s.Y.Values.Max());
            if (xMax == xMin) xMax = xMin + 1;
            if (yMax == yMin) yMax = yMin + 1;
            foreach (ChartDataSeries s in series)
            {
                int n = Math.Min(s.X.Length, s.Y.Length);
                PointF[] points = new PointF[n];
                for (int i = 0; i < n; i++)
                    points[i] = new PointF((float)(plot.Left + (s.X.Values[i] - xMin) / (xMax - xMin) * plot.Width),
                                           (float)(plot.Bottom - (s.Y.Values[i] - yMin) / (yMax - yMin) * plot.Height));
                using (Pen pen = new Pen(s.LineStyle.Color))
                    e.Graphics.DrawLines(pen, points);
            }
        }
    }

    public class Interaction
    {
        public bool Enabled { get; set; }
    }

    public class Title
    {
        public bool Visible { get; set; }
        public string Text { get; set; }
    }

    public class Area
    {
        public Axis AxisX { get; } = new Axis();
        public Axis AxisY { get; } = new Axis();
    }

    public class Axis
    {
        public FormatEnum AnnoFormat { get; set; }
        public bool AutoMax { get; set; } = true;
        public bool AutoMin { get; set; } = true;
        public string Text { get; set; }
    }

    /// <summary>The chart's groups of series; a chart has one.</summary>
    public class ChartGroupsCollection
    {
        private readonly ChartGroup group;
        internal ChartGroupsCollection(C1Chart chart) { group = new ChartGroup(chart); }

        public ChartGroup this[int index]
        {
            get
            {
                if (index != 0) throw new ArgumentOutOfRangeException(nameof(index));
                return group;
            }
        }
    }

    public class ChartGroup
    {
        internal ChartGroup(C1Chart chart) { ChartData = new ChartData(chart); }

        public ChartData ChartData { get; }
    }

    public class ChartData
    {
        internal ChartData(C1Chart chart) { SeriesList = new ChartDataSeriesCollection(chart); }

        public ChartDataSeriesCollection SeriesList { get; }
    }

    public class ChartDataSeriesCollection : IEnumerable
    {
        private readonly C1Chart chart;
        private readonly List<ChartDataSeries> list = new List<ChartDataSeries>();
        internal ChartDataSeriesCollection(C1Chart chart) { this.chart = chart; }

        public int Count => list.Count;

        public ChartDataSeries this[int index] => list[index];

        public ChartDataSeries AddNewSeries()
        {
            ChartDataSeries series = new ChartDataSeries(chart);
            list.Add(series);
            chart.Invalidate();
            return series;
        }

        public void Clear()
        {
            list.Clear();
            chart.Invalidate();
        }

        public IEnumerator GetEnumerator() => list.GetEnumerator();
    }

    public class ChartDataSeries
    {
        internal ChartDataSeries(C1Chart chart) { X = new ChartDataArray(chart); Y = new ChartDataArray(chart); }

        public ChartDataArray X { get; }
        public ChartDataArray Y { get; }
        public ChartSymbolStyle SymbolStyle { get; } = new ChartSymbolStyle();
        public ChartLineStyle LineStyle { get; } = new ChartLineStyle();
    }

    /// <summary>A series' values on one axis; dates are kept as OLE automation dates, as the chart plots them.</summary>
    public class ChartDataArray
    {
        private readonly C1Chart chart;
        internal ChartDataArray(C1Chart chart) { this.chart = chart; }

        internal double[] Values { get; private set; } = new double[0];

        public int Length => Values.Length;

        public object this[int index] => Values[index];

        public void CopyDataIn(object data)
        {
            Values = data == null ? new double[0]
                : ((IEnumerable)data).Cast<object>().Select(v => v is DateTime ? ((DateTime)v).ToOADate() : Convert.ToDouble(v)).ToArray();
            chart.Invalidate();
        }
    }

    public class ChartSymbolStyle
    {
        public Color Color { get; set; }
        public SymbolShapeEnum Shape { get; set; }
        public int Size { get; set; }
    }

    public class ChartLineStyle
    {
        public Color Color { get; set; } = Color.Black;
        public LinePatternEnum Pattern { get; set; } = LinePatternEnum.Solid;
    }
}
