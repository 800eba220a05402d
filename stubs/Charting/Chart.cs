// Stand-in for System.Windows.Forms.DataVisualization.Charting: Mono's copy fails here; only the members the program calls, drawn plainly.
using System.Collections;
using System.Collections.Generic;
using System.Drawing;

namespace System.Windows.Forms.DataVisualization.Charting
{
    /// <summary>
    /// Only these seven types exist here, and Bar and Area are drawn as vertical columns and Spline
    /// as straight segments. The library has many more types, draws Bar horizontally, Area as a
    /// filled region and Spline as a curve.
    /// </summary>
    public enum SeriesChartType { Point, FastLine, Line, Spline, Column, Bar, Area }

    /// <summary>List wrapper that repaints its chart whenever it changes.</summary>
    public abstract class ChartList<T> : IEnumerable<T>
    {
        internal readonly List<T> Items = new List<T>();
        internal readonly Control Owner;
        internal ChartList(Control owner) { Owner = owner; }
        public int Count => Items.Count;
        public T this[int index] => Items[index];
        public void Clear() { Items.Clear(); Owner?.Invalidate(); }
        internal T Put(T item) { Items.Add(item); Owner?.Invalidate(); return item; }
        public IEnumerator<T> GetEnumerator() => Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => Items.GetEnumerator();
    }

    public class DataPoint
    {
        public double XValue { get; set; }
        public double[] YValues { get; set; }
        public DataPoint(double x, double y) { XValue = x; YValues = new[] { y }; }
    }

    public class DataPointCollection : ChartList<DataPoint>
    {
        internal DataPointCollection(Control owner) : base(owner) { }
        public DataPoint AddY(double y) => Put(new DataPoint(Count + 1, y));
        public DataPoint AddXY(double x, double y) => Put(new DataPoint(x, y));
        public void Invalidate() => Owner?.Invalidate();
    }

    public class Series
    {
        public string Name { get; set; }
        public DataPointCollection Points { get; }
        public SeriesChartType ChartType { get; set; } = SeriesChartType.Column;
        public bool IsValueShownAsLabel { get; set; }
        public string LabelFormat { get; set; } = "";
        internal Series(string name, Control owner) { Name = name; Points = new DataPointCollection(owner); }
    }

    public class SeriesCollection : ChartList<Series>
    {
        internal SeriesCollection(Control owner) : base(owner) { }
        public Series Add(string name) => Put(new Series(name, Owner));
        public Series this[string name] => Items.Find(s => s.Name == name)
            ?? throw new ArgumentException("No series named '" + name + "'.");
    }

    public class Axis
    {
        public string Title { get; set; } = "";
        public double Minimum { get; set; } = double.NaN;
        public double Maximum { get; set; } = double.NaN;
    }

    public class ChartArea
    {
        public string Name { get; set; }
        public Axis AxisX { get; } = new Axis();
        public Axis AxisY { get; } = new Axis();
        public ChartArea() { }
        public ChartArea(string name) { Name = name; }
    }

    public class ChartAreaCollection : ChartList<ChartArea>
    {
        internal ChartAreaCollection(Control owner) : base(owner) { }
        public void Add(ChartArea area) => Put(area);
    }

    public class Title
    {
        public string Text { get; set; }
        public Font Font { get; set; }
        public Title(string text) { Text = text; }
    }

    public class TitleCollection : ChartList<Title>
    {
        internal TitleCollection(Control owner) : base(owner) { }
        public Title Add(string text) => Put(new Title(text));
    }

    public class Chart : Control
    {
        static readonly Color[] Palette = { Color.SteelBlue, Color.DarkOrange, Color.ForestGreen, Color.Crimson, Color.MediumPurple, Color.SaddleBrown, Color.DeepPink, Color.Gray };

        public SeriesCollection Series { get; }
        public ChartAreaCollection ChartAreas { get; }
        public TitleCollection Titles { get; }

        public Chart()
        {
            Series = new SeriesCollection(this);
            ChartAreas = new ChartAreaCollection(this);
            Titles = new TitleCollection(this);
            BackColor = Color.White;
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw, true);
        }

        /// <summary>
        /// Here this only repaints, since ranges are recomputed on every paint anyway.
        /// </summary>
        public void ResetAutoValues() => Invalidate();

        static bool Ok(double v) => !double.IsNaN(v) && !double.IsInfinity(v);

        // Range of the data along one axis (grown for labels, rounded to a nice tick step), overridden by the axis' fixed Minimum/Maximum; never empty.
        static double Range(Axis axis, IEnumerable<double> values, bool withZero, double pad, double grow, out double lo, out double hi)
        {
            lo = double.MaxValue; hi = double.MinValue;
            foreach (var v in values) if (Ok(v)) { lo = Math.Min(lo, v - pad); hi = Math.Max(hi, v + pad); }
            if (lo > hi) { lo = 0; hi = 1; }
            if (withZero) { lo = Math.Min(lo, 0); hi = Math.Max(hi, 0); }
            hi += (hi - lo) * grow;
            if (Ok(axis.Minimum)) lo = axis.Minimum;
            if (Ok(axis.Maximum)) hi = axis.Maximum;
            if (!(hi > lo)) { lo -= 0.5; hi = lo + 1; }
            double raw = (hi - lo) / 5, mag = Math.Pow(10, Math.Floor(Math.Log10(raw))), f = raw / mag;
            double step = (f <= 1 ? 1 : f <= 2 ? 2 : f <= 5 ? 5 : 10) * mag;
            if (!Ok(axis.Minimum)) lo = Math.Floor(lo / step) * step;
            if (!Ok(axis.Maximum)) hi = Math.Ceiling(hi / step) * step;
            return step;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            var g = e.Graphics;
            g.Clear(Color.White);
            float top = 4;
            foreach (var t in Titles.Items)
            {
                var f = t.Font ?? Font;
                var sz = g.MeasureString(t.Text ?? "", f);
                g.DrawString(t.Text ?? "", f, Brushes.Black, (Width - sz.Width) / 2, top);
                top += sz.Height + 2;
            }
            if (ChartAreas.Count == 0) return;
            // Only the first chart area is drawn, and all series go into it; the library draws
            // every area in the collection, each with the series assigned to it.
            var area = ChartAreas[0];
            var all = new List<DataPoint>();
            foreach (var s in Series.Items) all.AddRange(s.Points.Items);
            var columns = Series.Items.FindAll(s => s.ChartType == SeriesChartType.Column || s.ChartType == SeriesChartType.Bar || s.ChartType == SeriesChartType.Area);
            bool bars = columns.Count > 0;
            double xStep = Range(area.AxisX, all.ConvertAll(p => p.XValue), false, bars ? 0.5 : 0, 0, out double x0, out double x1);
            double yStep = Range(area.AxisY, all.ConvertAll(p => p.YValues.Length > 0 ? p.YValues[0] : double.NaN), bars, 0, Series.Items.Exists(s => s.IsValueShownAsLabel) ? 0.1 : 0, out double y0, out double y1);

            float lh = Font.Height;
            var plot = new RectangleF(lh * 2 + 50, top + lh + 6, Width - lh * 2 - 80, Height - top - 3 * lh - 34);
            if (plot.Width < 10 || plot.Height < 10) return;
            Func<double, float> sx = x => plot.Left + (float)((x - x0) / (x1 - x0) * plot.Width);
            Func<double, float> sy = y => plot.Bottom - (float)((y - y0) / (y1 - y0) * plot.Height);

            // Axes with ticks at the nice steps, then the axis titles.
            for (double k = Math.Ceiling(x0 / xStep - 1e-9), v; (v = k * xStep) <= x1 + xStep * 1e-9 && k < Math.Ceiling(x0 / xStep) + 40; k++)
            {
                string t = v.ToString("G4");
                g.DrawString(t, Font, Brushes.Black, sx(v) - g.MeasureString(t, Font).Width / 2, plot.Bottom + 3);
            }
            for (double k = Math.Ceiling(y0 / yStep - 1e-9), v; (v = k * yStep) <= y1 + yStep * 1e-9 && k < Math.Ceiling(y0 / yStep) + 40; k++)
            {
                string t = v.ToString("G4");
                g.DrawLine(Pens.Gainsboro, plot.Left, sy(v), plot.Right, sy(v));
                g.DrawString(t, Font, Brushes.Black, plot.Left - g.MeasureString(t, Font).Width - 3, sy(v) - lh / 2);
            }
            g.DrawLine(Pens.Black, plot.Left, plot.Top, plot.Left, plot.Bottom);
            g.DrawLine(Pens.Black, plot.Left, plot.Bottom, plot.Right, plot.Bottom);
            var xt = area.AxisX.Title ?? "";
            g.DrawString(xt, Font, Brushes.Black, plot.Left + (plot.Width - g.MeasureString(xt, Font).Width) / 2, plot.Bottom + lh + 8);
            var yt = area.AxisY.Title ?? "";
            var state = g.Save();
            g.TranslateTransform(4, plot.Top + (plot.Height + g.MeasureString(yt, Font).Width) / 2);
            g.RotateTransform(-90);
            g.DrawString(yt, Font, Brushes.Black, 0, 0);
            g.Restore(state);

            // Series, clipped to the plot; bars of several column series sit side by side.
            g.SetClip(plot);
            var labels = new List<KeyValuePair<string, PointF>>();
            var xs2 = new SortedSet<double>(all.ConvertAll(p => p.XValue));
            double step = 1; double prev = double.NaN;
            foreach (var x in xs2) { if (Ok(prev) && x - prev > 0) step = Math.Min(step, x - prev); prev = x; }
            // Every column series gets the same slot width of 80% of the smallest X gap, split
            // evenly, whereas the library sizes columns through its own point width settings.
            float slot = Math.Max(1f, Math.Abs(sx(x0 + step) - sx(x0)) * 0.8f), bw = slot / Math.Max(1, columns.Count);
            for (int si = 0; si < Series.Count; si++)
            {
                var s = Series[si];
                var color = Palette[si % Palette.Length];
                using (var pen = new Pen(color, 2))
                using (var brush = new SolidBrush(color))
                {
                    PointF? last = null;
                    int ci = columns.IndexOf(s);
                    foreach (var p in s.Points.Items)
                    {
                        double y = p.YValues.Length > 0 ? p.YValues[0] : double.NaN;
                        if (!Ok(y) || !Ok(p.XValue)) { last = null; continue; }
                        float px = sx(p.XValue), py = sy(y);
                        if (ci >= 0)
                        {
                            float left = px - slot / 2 + ci * bw, zero = sy(Math.Max(y0, Math.Min(y1, 0)));
                            g.FillRectangle(brush, left, Math.Min(py, zero), Math.Max(1, bw - 1), Math.Abs(zero - py));
                            px = left + bw / 2;
                        }
                        else if (s.ChartType == SeriesChartType.Point) g.FillEllipse(brush, px - 3, py - 3, 6, 6);
                        else if (last.HasValue) g.DrawLine(pen, last.Value, new PointF(px, py));
                        last = new PointF(px, py);
                        if (s.IsValueShownAsLabel)
                        {
                            string txt = y.ToString(string.IsNullOrEmpty(s.LabelFormat) ? "G" : s.LabelFormat);
                            if (RectangleF.Inflate(plot, 1, 1).Contains(px, py)) labels.Add(new KeyValuePair<string, PointF>(txt, new PointF(px - g.MeasureString(txt, Font).Width / 2, py - lh - 1)));
                        }
                    }
                }
            }
            g.ResetClip();
            foreach (var l in labels) g.DrawString(l.Key, Font, Brushes.Black, l.Value);
            // Legend: series names in their colours along the top right.
            float lx = plot.Right;
            // A legend of all series is always drawn here, while the library shows one only when a
            // Legend is present in the chart's Legends collection.
            for (int si = Series.Count - 1; si >= 0; si--)
            {
                string n = Series[si].Name ?? "";
                lx -= g.MeasureString(n, Font).Width + 16;
                using (var b = new SolidBrush(Palette[si % Palette.Length])) g.FillRectangle(b, lx, plot.Top - lh + 2, 9, 9);
                g.DrawString(n, Font, Brushes.Black, lx + 11, plot.Top - lh - 1);
            }
        }
    }
}
