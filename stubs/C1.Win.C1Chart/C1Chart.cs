// Stand-in for ComponentOne's C1.Win.C1Chart chart control, written for this project. 098 PelviLix
// imports the namespace but calls no member of it, so the control holds nothing yet: a WinForms Control
// that paints its plot area with GDI+. Members that later parts call are added here as they need them.
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1Chart
{
    public class C1Chart : Control
    {
        public C1Chart()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint, true);
            BackColor = SystemColors.Window;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Rectangle plot = ClientRectangle;
            plot.Inflate(-8, -8);
            if (plot.Width > 0 && plot.Height > 0)
                e.Graphics.DrawRectangle(SystemPens.ControlDark, plot);
        }
    }
}
