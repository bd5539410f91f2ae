// Stand-in for ChartFX for .NET's Chart control (ChartFX.WinForms.Chart), written for this project:
// scatter and line charts in one or more panes drawn with GDI+, with titles, axes, interlaced grids,
// a legend, point labels, tooltips, mouse hit-testing, a real-time scrolling buffer and a context
// menu built from the point and background menu commands. Values of 1E+108 (Hidden) are not drawn.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using ChartFX.WinForms.Adornments;

namespace ChartFX.WinForms
{
    public class Chart : Control, ISupportInitialize
    {
        public const double Hidden = 1.0E+108;
        private const int PointMenu = 29473, BackgroundMenu = 29483;
        private static readonly Color[] Palette = { Color.SteelBlue, Color.OrangeRed, Color.ForestGreen, Color.Goldenrod, Color.MediumPurple, Color.Teal };
        private readonly ToolTip _tip = new ToolTip();
        private readonly Dictionary<string, string> _messages = new Dictionary<string, string>();
        private Rectangle _legend;

        public Chart()
        {
            SetStyle(ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint | ControlStyles.ResizeRedraw, true);
            BackColor = Color.White;
            AxisX = new AxisX { Chart = this };
            Panes = new PaneCollection(this);
            Panes.Add(new Pane());
            Data = new DataValues(this);
            Series = new SeriesCollection(this);
            Points = new PointCollection(this);
            RealTime = new RealTimeSettings(Data);
        }

        public AllSeriesAttributes AllSeries { get; } = new AllSeriesAttributes();
        public AxisX AxisX { get; }
        public AxisY AxisY => Panes[0].AxisY;
        public PaneCollection Panes { get; }
        public DataValues Data { get; }
        public SeriesCollection Series { get; }
        public PointCollection Points { get; }
        public RealTimeSettings RealTime { get; }
        public LegendBoxAttributes LegendBox { get; } = new LegendBoxAttributes();
        public Margin PlotAreaMargin { get; } = new Margin();
        public RandomDataAttributes RandomData { get; } = new RandomDataAttributes();
        public TitleCollection Titles { get; } = new TitleCollection();
        public ToolBar ToolBar { get; } = new ToolBar();
        public CommandCollection Commands { get; } = new CommandCollection();
        public ChartStyles ExtraStyle { get; set; }
        public bool Zoom { get; set; }
        public SimpleBorder Border { get; set; }

        public new event EventHandler<HitTestEventArgs> MouseDown;
        public new event EventHandler<HitTestEventArgs> MouseMove;
        public new event EventHandler<HitTestEventArgs> MouseUp;
        public new event EventHandler<HitTestEventArgs> MouseDoubleClick;
        public event EventHandler<PointLabelEventArgs> GetPointLabel;
        public event EventHandler<AxisLabelEventArgs> GetAxisLabel;
        public event EventHandler<GetTipEventArgs> GetTip;
        public event EventHandler<CommandUIEventArgs> UserCommand;

        /// <summary>Text shown in place of the plot; "NoData" is shown while the chart has no value to draw.</summary>
        public void SetMessageText(string id, string text) { _messages[id] = text; Invalidate(); }

        public void BeginInit() { SuspendLayout(); }
        public void EndInit() { ResumeLayout(); }

        private static bool Valid(double v) => !double.IsNaN(v) && Math.Abs(v) < 1e100;

        private Pane PaneOf(int series) => Series[series].Pane ?? Panes[0];

        /// <summary>The drawable values of the visible series.</summary>
        private IEnumerable<(int s, int p, double x, double y)> Values()
        {
            bool scatter = AllSeries.Gallery == Gallery.Scatter && Data.XValues.HasData;
            int points = Data.Points;
            for (int s = 0; s < Data.Series; s++)
            {
                if (!Series[s].Visible) continue;
                for (int p = 0; p < points; p++)
                {
                    double y = Data.YValues[s, p], x = scatter ? Data.XValues[s, p] : p;
                    if (Valid(x) && Valid(y)) yield return (s, p, x, y);
                }
            }
        }

        /// <summary>Places the panes and axes in the client area and sets the ranges of axes without Min and Max.</summary>
        internal void DoLayout()
        {
            var values = Values().ToList();
            int top = 4 + Titles.Sum(t => t.Font.Height + 2) + 6 + PlotAreaMargin.Top;
            int legendWidth = LegendBox.Visible && Enumerable.Range(0, Data.Series).Any(s => Series[s].Visible && !string.IsNullOrEmpty(Series[s].Text)) ? 110 : 0;
            int left = 60 + PlotAreaMargin.Left, right = Width - 12 - legendWidth - PlotAreaMargin.Right;
            int bottom = Height - 38 - PlotAreaMargin.Bottom, gap = 12;
            _legend = new Rectangle(right + 8, top, legendWidth - 8, bottom - top);
            SetRange(AxisX, values.Select(v => v.x));
            AxisX.P0 = left;
            AxisX.P1 = right;
            int paneHeight = (bottom - top - gap * (Panes.Count - 1)) / Panes.Count;
            foreach (var pane in Panes)
            {
                pane.Bounds = new Rectangle(left, top, right - left, paneHeight);
                SetRange(pane.AxisY, values.Where(v => PaneOf(v.s) == pane).Select(v => v.y));
                pane.AxisY.P0 = pane.Bounds.Bottom;
                pane.AxisY.P1 = pane.Bounds.Top;
                top += paneHeight + gap;
            }
        }

        private static void SetRange(Axis axis, IEnumerable<double> values)
        {
            if (!axis.IsAuto) return;
            var list = values.ToList();
            axis.AutoMin = list.Count == 0 ? 0 : list.Min();
            axis.AutoMax = list.Count == 0 ? 1 : list.Max();
            if (axis.AutoMax == axis.AutoMin) { axis.AutoMin -= 1; axis.AutoMax += 1; }
        }

        /// <summary>About five round values between min and max.</summary>
        private static IEnumerable<double> Ticks(double min, double max)
        {
            double span = max - min;
            if (!(span > 0) || double.IsInfinity(span)) yield break;
            double step = Math.Pow(10, Math.Floor(Math.Log10(span / 5)));
            step *= new[] { 1, 2, 5, 10 }.First(m => span / (step * m) <= 6);
            for (double v = Math.Ceiling(min / step) * step; v <= max + step * 1e-9; v += step) yield return v;
        }

        private string AxisLabel(Axis axis, double value)
        {
            var e = new AxisLabelEventArgs(axis, value, axis.LabelsFormat.Text(value));
            GetAxisLabel?.Invoke(this, e);
            return e.Text;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            DoLayout();
            var g = e.Graphics;
            if (Border != null) using (var pen = new Pen(Border.Color)) g.DrawRectangle(pen, 0, 0, Width - 1, Height - 1);
            int y = 4;
            foreach (var t in Titles)
            {
                TextRenderer.DrawText(g, t.Text, t.Font, new Rectangle(0, y, Width, t.Font.Height), ForeColor, TextFormatFlags.HorizontalCenter);
                y += t.Font.Height + 2;
            }
            foreach (var pane in Panes) DrawPane(g, pane);
            DrawXAxis(g);
            var values = Values().ToList();
            if (values.Count == 0 && _messages.TryGetValue("NoData", out var message))
                TextRenderer.DrawText(g, message, Font, Panes[0].Bounds, ForeColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.WordBreak);
            DrawSeries(g, values);
            DrawLegend(g);
        }

        private void DrawPane(Graphics g, Pane pane)
        {
            var axis = pane.AxisY;
            var r = pane.Bounds;
            var ticks = Ticks(axis.Min, axis.Max).ToList();
            for (int i = 0; i < ticks.Count; i++)
            {
                int py = axis.Map(ticks[i]);
                if (axis.Grids.Interlaced && i % 2 == 0 && i + 1 < ticks.Count)
                    g.FillRectangle(Brushes.WhiteSmoke, r.Left, axis.Map(ticks[i + 1]), r.Width, py - axis.Map(ticks[i + 1]));
                g.DrawLine(Pens.Gainsboro, r.Left, py, r.Right, py);
                TextRenderer.DrawText(g, AxisLabel(axis, ticks[i]), Font, new Rectangle(0, py - 8, r.Left - 4, 16), ForeColor, TextFormatFlags.Right | TextFormatFlags.VerticalCenter);
            }
            g.DrawRectangle(Pens.Gray, r);
            if (!string.IsNullOrEmpty(axis.Title.Text))
            {
                var state = g.Save();
                g.TranslateTransform(2, r.Top + r.Height / 2);
                g.RotateTransform(-90);
                var size = g.MeasureString(axis.Title.Text, axis.Title.Font);
                g.DrawString(axis.Title.Text, axis.Title.Font, Brushes.Black, -size.Width / 2, 0);
                g.Restore(state);
            }
        }

        private void DrawXAxis(Graphics g)
        {
            var r = Panes[Panes.Count - 1].Bounds;
            foreach (var v in Ticks(AxisX.Min, AxisX.Max))
            {
                int px = AxisX.Map(v);
                g.DrawLine(Pens.Gray, px, r.Bottom, px, r.Bottom + 4);
                TextRenderer.DrawText(g, AxisLabel(AxisX, v), Font, new Rectangle(px - 50, r.Bottom + 5, 100, 16), ForeColor, TextFormatFlags.HorizontalCenter);
            }
            if (!string.IsNullOrEmpty(AxisX.Title.Text))
                TextRenderer.DrawText(g, AxisX.Title.Text, AxisX.Title.Font, new Rectangle(r.Left, r.Bottom + 20, r.Width, 18), ForeColor, TextFormatFlags.HorizontalCenter);
        }

        private void DrawSeries(Graphics g, List<(int s, int p, double x, double y)> values)
        {
            // Any gallery other than Lines is drawn here as markers only, and Scatter takes X
            // values only when XValues has data. ChartFX draws each gallery type in its own form.
            bool lines = AllSeries.Gallery == Gallery.Lines;
            foreach (var series in values.GroupBy(v => v.s))
            {
                int s = series.Key, size = Series[s].MarkerSize;
                var pane = PaneOf(s);
                var color = Palette[s % Palette.Length];
                g.SetClip(Rectangle.Inflate(pane.Bounds, size, size));
                var pts = series.Select(v => new Point(AxisX.Map(v.x), pane.AxisY.Map(v.y))).ToArray();
                if (lines && pts.Length > 1) using (var pen = new Pen(color, 2)) g.DrawLines(pen, pts);
                int i = 0;
                foreach (var v in series)
                {
                    var pt = pts[i++];
                    if (size > 0) DrawMarker(g, s, v.p, pt, size, color);
                    DrawPointLabel(g, s, v.p, pt, size);
                }
                g.ResetClip();
            }
        }

        private void DrawMarker(Graphics g, int s, int p, Point pt, int size, Color seriesColor)
        {
            PointAttributes own = Points.Find(s, p), all = Points.Find(-1, p);
            var color = own != null && !own.Color.IsEmpty ? own.Color : all != null && !all.Color.IsEmpty ? all.Color : seriesColor;
            var shape = own ?? all;
            var rect = new Rectangle(pt.X - size / 2, pt.Y - size / 2, size, size);
            if (shape != null && shape.MarkerShape == MarkerShape.Image && shape.Picture != null)
                g.DrawImage(shape.Picture, rect);
            else
                using (var brush = new SolidBrush(color)) g.FillEllipse(brush, rect);
        }

        /// <summary>Point labels are drawn where a GetPointLabel handler gives them text.</summary>
        private void DrawPointLabel(Graphics g, int s, int p, Point pt, int size)
        {
            // A label appears only when a GetPointLabel handler supplies text. ChartFX instead
            // labels points with their values by itself once PointLabels are made visible.
            if (GetPointLabel == null) return;
            var e = new PointLabelEventArgs(s, p);
            GetPointLabel(this, e);
            if (string.IsNullOrEmpty(e.Text)) return;
            var textSize = TextRenderer.MeasureText(e.Text, Font);
            var align = Series[s].PointLabels.Alignment;
            int x = align == StringAlignment.Far ? pt.X + size / 2 + 2 : align == StringAlignment.Near ? pt.X - size / 2 - 2 - textSize.Width : pt.X - textSize.Width / 2;
            int y = align == StringAlignment.Center ? pt.Y - size / 2 - textSize.Height : pt.Y - textSize.Height / 2;
            TextRenderer.DrawText(g, e.Text, Font, new Point(x, y), ForeColor);
        }

        private void DrawLegend(Graphics g)
        {
            if (_legend.Width <= 0) return;
            int y = _legend.Top;
            for (int s = 0; s < Data.Series; s++)
            {
                if (!Series[s].Visible || string.IsNullOrEmpty(Series[s].Text)) continue;
                using (var brush = new SolidBrush(Palette[s % Palette.Length])) g.FillRectangle(brush, _legend.Left, y + 3, 10, 10);
                TextRenderer.DrawText(g, Series[s].Text, Font, new Point(_legend.Left + 14, y), ForeColor);
                y += 18;
            }
        }

        /// <summary>The drawn point nearest to the mouse, within its marker.</summary>
        private HitTestEventArgs HitTest(MouseEventArgs e)
        {
            DoLayout();
            int series = -1, point = -1;
            double best = double.MaxValue;
            foreach (var v in Values())
            {
                double dx = AxisX.Map(v.x) - e.X, dy = PaneOf(v.s).AxisY.Map(v.y) - e.Y;
                double d = Math.Sqrt(dx * dx + dy * dy);
                if (d <= Math.Max(4, Series[v.s].MarkerSize / 2.0 + 2) && d < best) { best = d; series = v.s; point = v.p; }
            }
            return new HitTestEventArgs(e, point < 0 ? HitType.Other : HitType.Series, series, point);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            MouseDown?.Invoke(this, HitTest(e));
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            var hit = HitTest(e);
            MouseMove?.Invoke(this, hit);
            string text = null;
            if (hit.HitType == HitType.Series)
            {
                var tip = new GetTipEventArgs(hit.HitType, hit.Series, hit.Point, Data.YValues[hit.Series, hit.Point].ToString());
                GetTip?.Invoke(this, tip);
                text = tip.Text;
            }
            if (_tip.GetToolTip(this) != (text ?? "")) _tip.SetToolTip(this, text);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            var hit = HitTest(e);
            MouseUp?.Invoke(this, hit);
            if (e.Button == MouseButtons.Right) ShowContextMenu(hit);
        }

        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            MouseDoubleClick?.Invoke(this, HitTest(e));
        }

        /// <summary>The point menu over a point, else the background menu; choosing an entry raises UserCommand.</summary>
        private void ShowContextMenu(HitTestEventArgs hit)
        {
            var menu = new ContextMenuStrip();
            foreach (int id in Commands[hit.HitType == HitType.Series ? PointMenu : BackgroundMenu].SubCommands)
            {
                var command = Commands[id];
                var item = new ToolStripMenuItem(command.Text) { Enabled = command.Enabled };
                item.Click += (o, a) => UserCommand?.Invoke(this, new CommandUIEventArgs(id, hit.Point));
                menu.Items.Add(item);
            }
            if (menu.Items.Count > 0) menu.Show(this, hit.Location);
        }
    }
}
