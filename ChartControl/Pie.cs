using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace PieControl
{
	internal class Slice
	{
		public double value;
		public string label;
		public Color color;
	}

	/// <summary>
	/// The slices of a Pie: a size, a legend label and a colour per slice.
	/// </summary>
	public class Series
	{
		internal ArrayList m_alSlices = new ArrayList();

		private Color m_series_color = Color.Blue;

		/// <summary>
		/// The colour of the slices added next without a colour of their own.
		/// </summary>
		public Color SeriesColor {
			get	{ return m_series_color; }
			set	{ m_series_color = value; }
		}

		public void AddXY(double value, string label)
		{
			AddXY(value, label, m_series_color);
		}

		public void AddXY(double value, string label, Color colour)
		{
			Slice p = new Slice();
			p.value = value;
			p.label = label;
			p.color = colour;
			m_alSlices.Add(p);
		}
	}

	/// <summary>
	/// Pie chart control: heading and sub heading at the top, the pie on the left and a legend
	/// column on the right. Slices are polygons, as the Compact Framework has no FillPie. Every
	/// property setter invalidates the control, so the next paint picks up the change.
	/// </summary>
	public class Pie : System.Windows.Forms.Control
	{
		private ArrayList m_alSeries = new ArrayList();

		private string m_strHeading = "";
		private string m_strSubHeading = "";
		private Font m_fntHeading = new Font("Verdana", 8.0f, FontStyle.Bold);
		private Font m_fntSubHeading = new Font("Arial", 7.0f, FontStyle.Bold);
		private Font m_fnt = new Font("Tahoma", 7.0f, FontStyle.Regular);
		private int m_legend_width = 100;
		private Color m_legend_back_color = Color.White;
		private int m_pie_resolution = 20;

		public Pie()
		{
			SetStyle(ControlStyles.ResizeRedraw, true);
		}

		public string Heading {
			get	{ return m_strHeading; }
			set
			{
				m_strHeading = value;
				Invalidate();
			}
		}

		public string SubHeading {
			get	{ return m_strSubHeading; }
			set
			{
				m_strSubHeading = value;
				Invalidate();
			}
		}

		public int LegendWidth {
			get	{ return m_legend_width; }
			set
			{
				m_legend_width = value;
				Invalidate();
			}
		}

		public Color LegendBackColor {
			get	{ return m_legend_back_color; }
			set
			{
				m_legend_back_color = value;
				Invalidate();
			}
		}

		/// <summary>
		/// The number of polygon points along each slice's arc.
		/// </summary>
		public int PieResolution {
			get	{ return m_pie_resolution; }
			set
			{
				m_pie_resolution = value;
				Invalidate();
			}
		}

		public void ClearAll()
		{
			m_alSeries.Clear();
			Invalidate();
		}

		public void AddSeries(Series s)
		{
			m_alSeries.Add(s);
			Invalidate();
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			Graphics g = e.Graphics;
			int top = 0;

			g.Clear(BackColor);

			// Headings are centred at the top; an empty sub heading takes no room.
			if(m_strHeading != "")
			{
				SizeF size = g.MeasureString(m_strHeading, m_fntHeading);
				g.DrawString(m_strHeading, m_fntHeading, new SolidBrush(Color.Black), (Width - size.Width)/2, top);
				top += (int)size.Height;
			}
			if(m_strSubHeading != "")
			{
				SizeF size = g.MeasureString(m_strSubHeading, m_fntSubHeading);
				g.DrawString(m_strSubHeading, m_fntSubHeading, new SolidBrush(Color.Black), (Width - size.Width)/2, top);
				top += (int)size.Height;
			}

			Rectangle rcLegend = new Rectangle(Width - m_legend_width, top, m_legend_width, Height - top);
			g.FillRectangle(new SolidBrush(m_legend_back_color), rcLegend);

			// The pie is the largest circle left of the legend, less a 2 px border.
			float fRadius = Math.Min(rcLegend.Left, rcLegend.Height)/2f - 2;
			PointF ptCentre = new PointF(rcLegend.Left/2f, top + rcLegend.Height/2f);
			int iPoints = Math.Max(2, m_pie_resolution);
			int iRow = (int)g.MeasureString("0", m_fnt).Height;
			int y = top + 2;

			double dTotal = 0;
			foreach(Series s in m_alSeries)
				foreach(Slice p in s.m_alSlices)
					if(p.value > 0)
						dTotal += p.value;

			// Slices run clockwise from twelve o'clock, each an angle in proportion to its value.
			// A slice of 0 gets no wedge, but still its legend entry.
			double dAngle = -Math.PI/2;
			foreach(Series s in m_alSeries)
			foreach(Slice p in s.m_alSlices)
			{
				if(p.value > 0 && fRadius > 0)
				{
					double dSweep = p.value/dTotal*2*Math.PI;
					PointF[] pts = new PointF[iPoints + 1];
					pts[0] = ptCentre;
					for(int i = 0; i < iPoints; i++)
					{
						double a = dAngle + dSweep*i/(iPoints - 1);
						pts[i + 1] = new PointF(ptCentre.X + fRadius*(float)Math.Cos(a), ptCentre.Y + fRadius*(float)Math.Sin(a));
					}
					g.FillPolygon(new SolidBrush(p.color), pts);
					dAngle += dSweep;
				}

				g.FillRectangle(new SolidBrush(p.color), rcLegend.Left + 2, y + 2, iRow - 4, iRow - 4);
				g.DrawString(p.label, m_fnt, new SolidBrush(Color.Black), rcLegend.Left + iRow, y);
				y += iRow;
			}
		}
	}
}
