// Stand-in for ComponentOne's C1.Win.C1Chart3D chart control, written for this project. It holds only the
// members that the project's code calls (096's volatility viewer: one chart group whose data is a grid
// of Z values over evenly spaced X and Y, its contour settings, the three axes' titles and Z range, the
// view's rotation), under the names the callers spell. The control draws the grid seen from above: each
// cell filled with its zone's colour (NumLevels zones between the Z axis' Min and Max, blue low to red
// high), the holes left blank, the X and Y axes' titles and ranges beside it; the rotation is kept and
// not drawn.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1Chart3D
{
    public enum Chart3DTypeEnum { Bar, Surface, Contour, Scatter }
    public enum TextRotationEnum { None, Horizontal, Rotated }

    public class C1Chart3D : Control, ISupportInitialize
    {
        public C1Chart3D()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint | ControlStyles.SupportsTransparentBackColor, true);
            BackColor = SystemColors.Window;
            ChartArea = new Chart3DArea(this);
            ChartGroups = new Chart3DGroupsCollection(this);
        }

        /// <summary>The designer's saved layout (kept, not read).</summary>
        public string PropBag { get; set; }

        public Chart3DArea ChartArea { get; }

        public Chart3DGroupsCollection ChartGroups { get; }

        public void BeginInit() { }

        public void EndInit() { }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Graphics g = e.Graphics;
            Chart3DDataSetGrid grid = ChartGroups[0].ChartData.SetGrid;
            Rectangle plot = new Rectangle(60, 10, Math.Max(10, Width - 80), Math.Max(10, Height - 60));
            g.DrawRectangle(Pens.Gray, plot);

            using (StringFormat centre = new StringFormat { Alignment = StringAlignment.Center })
            {
                g.DrawString(ChartArea.AxisX.Title ?? "", Font, Brushes.Black, new RectangleF(plot.Left, plot.Bottom + 22, plot.Width, 20), centre);
                g.DrawString(ChartArea.AxisY.Title ?? "", Font, Brushes.Black, new RectangleF(0, plot.Top + plot.Height / 2 - 10, 58, 40), centre);
            }
            if (grid == null || grid.Values == null) return;

            int nx = grid.Values.GetLength(0), ny = grid.Values.GetLength(1);
            if (nx == 0 || ny == 0) return;
            double zMin = ChartArea.AxisZ.Min, zMax = ChartArea.AxisZ.Max;
            if (zMax <= zMin) zMax = zMin + 1;
            int levels = Math.Max(1, ChartGroups[0].Contour.NumLevels);
            float cw = (float)plot.Width / nx, ch = (float)plot.Height / ny;

            for (int i = 0; i < nx; i++)
                for (int j = 0; j < ny; j++)
                {
                    double z = grid.Values[i, j];
                    if (double.IsNaN(z) || double.IsInfinity(z) || z == grid.Hole) continue;
                    double t = Math.Max(0, Math.Min(1, (z - zMin) / (zMax - zMin)));
                    if (ChartGroups[0].Contour.IsZoned) t = Math.Min(levels - 1, Math.Floor(t * levels)) / Math.Max(1, levels - 1);
                    using (SolidBrush b = new SolidBrush(Color.FromArgb((int)(255 * t), 64, (int)(255 * (1 - t)))))
                        g.FillRectangle(b, plot.Left + i * cw, plot.Bottom - (j + 1) * ch, cw + 1, ch + 1);
                }

            string xs = (grid.StartX).ToString("0.##") + " .. " + (grid.StartX + (nx - 1) * grid.IncrementX).ToString("0.##");
            string ys = (grid.StartY).ToString("0.##") + " .. " + (grid.StartY + (ny - 1) * grid.IncrementY).ToString("0.##");
            g.DrawString(xs, Font, Brushes.Black, plot.Left, plot.Bottom + 4);
            g.DrawString(ys, Font, Brushes.Black, 0, plot.Top);
        }
    }

    public class Chart3DArea
    {
        internal Chart3DArea(C1Chart3D chart)
        {
            AxisX = new Chart3DAxis(chart);
            AxisY = new Chart3DAxis(chart);
            AxisZ = new Chart3DAxis(chart);
            View = new Chart3DView(chart);
        }

        public Chart3DAxis AxisX { get; }
        public Chart3DAxis AxisY { get; }
        public Chart3DAxis AxisZ { get; }
        public Chart3DView View { get; }
    }

    public class Chart3DAxis
    {
        private readonly C1Chart3D chart;
        private string title;
        private double min, max = 1;

        internal Chart3DAxis(C1Chart3D chart) { this.chart = chart; }

        public string Title
        {
            get => title;
            set { title = value; chart.Invalidate(); }
        }

        public double Min
        {
            get => min;
            set { min = value; chart.Invalidate(); }
        }

        public double Max
        {
            get => max;
            set { max = value; chart.Invalidate(); }
        }
    }

    /// <summary>How the chart is turned (kept; the stand-in draws the grid from above).</summary>
    public class Chart3DView
    {
        private readonly C1Chart3D chart;
        internal Chart3DView(C1Chart3D chart) { this.chart = chart; }

        public TextRotationEnum TextRotation { get; set; }
        public int RotationX { get; set; } = 45;
        public int RotationZ { get; set; } = 45;
    }

    public class Chart3DGroupsCollection
    {
        private readonly Chart3DGroup group;
        internal Chart3DGroupsCollection(C1Chart3D chart) { group = new Chart3DGroup(chart); }

        public int Count => 1;

        public Chart3DGroup this[int index]
        {
            get
            {
                if (index != 0) throw new ArgumentOutOfRangeException(nameof(index));
                return group;
            }
        }
    }

    public class Chart3DGroup
    {
        internal Chart3DGroup(C1Chart3D chart)
        {
            Contour = new Chart3DContour(chart);
            ChartData = new Chart3DData(chart);
        }

        public Chart3DTypeEnum ChartType { get; set; } = Chart3DTypeEnum.Surface;
        public Chart3DContour Contour { get; }
        public Chart3DData ChartData { get; }
    }

    public class Chart3DContour
    {
        private readonly C1Chart3D chart;
        private int numLevels = 10;

        internal Chart3DContour(C1Chart3D chart) { this.chart = chart; }

        public bool IsZoned { get; set; }
        public bool IsContoured { get; set; }

        public int NumLevels
        {
            get => numLevels;
            set { numLevels = value; chart.Invalidate(); }
        }
    }

    public class Chart3DData
    {
        private readonly C1Chart3D chart;
        private Chart3DDataSetGrid grid;

        internal Chart3DData(C1Chart3D chart) { this.chart = chart; }

        /// <summary>The data: a grid of Z values; setting it redraws the chart.</summary>
        public Chart3DDataSetGrid SetGrid
        {
            get => grid;
            set { grid = value; chart.Invalidate(); }
        }
    }

    /// <summary>Z values over X = StartX + i * IncrementX and Y = StartY + j * IncrementY; a value equal to Hole is not drawn.</summary>
    public class Chart3DDataSetGrid
    {
        public Chart3DDataSetGrid(double startX, double startY, double incrementX, double incrementY, float[,] values)
        {
            StartX = startX;
            StartY = startY;
            IncrementX = incrementX;
            IncrementY = incrementY;
            Values = new double[values.GetLength(0), values.GetLength(1)];
            for (int i = 0; i < values.GetLength(0); i++)
                for (int j = 0; j < values.GetLength(1); j++)
                    Values[i, j] = values[i, j];
        }

        public Chart3DDataSetGrid(double startX, double startY, double incrementX, double incrementY, double[,] values)
        {
            StartX = startX;
            StartY = startY;
            IncrementX = incrementX;
            IncrementY = incrementY;
            Values = values;
        }

        public double StartX { get; }
        public double StartY { get; }
        public double IncrementX { get; }
        public double IncrementY { get; }
        public double[,] Values { get; }
        public double Hole { get; set; } = double.NaN;
    }
}
