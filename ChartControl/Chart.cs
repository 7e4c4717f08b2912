using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace ChartControl
{
	/// <summary>
	/// Bar or line chart control that draws its series, or Values when it has none, under its Text
	/// as heading. Every property setter invalidates the control, so the next paint picks up the
	/// change.
	/// </summary>
	public class Chart : System.Windows.Forms.Control
	{
		private DataPointDictionary m_dpdValues = new DataPointDictionary();
		private ArrayList m_alSeries = new ArrayList();

		private const int iY_AXIS_SECTIONS = 10;

		private string m_strHeading = "";
		private string m_strSubHeading = "";
		private Font m_fntHeading = new Font("Verdana", 8.0f, FontStyle.Bold);
		private Font m_fntSubHeading = new Font("Arial", 7.0f, FontStyle.Bold);
		private Font m_fnt = new Font("Arial", 7.0f, FontStyle.Bold);
		private Color m_bar_color = Color.DarkBlue;
		private Color m_chart_back_color = Color.SkyBlue;
		private Color m_bar_border_color = Color.Black;
		private Color m_scale_line_color = Color.DarkGray;
		private int  m_column_margin = 0;
		private bool m_draw_bar_border = true;
		private bool m_multi_color = false;
		private bool m_draw_scale_values = true;
		private bool m_draw_scale_lines = false;
		private bool m_draw_bottom_values = true;
		private ChartType m_type = ChartType.Bars;
		private bool m_filled_line = true;
		private bool m_auto_y_scale = true;
		private int m_scale_intervals = 1;

		private float				fCenterX;
		private int					iFontLabelHeight;
		private float				fMaxValue;
		private SizeF				sizeHeading;
		// The bar brushes of MultiColoredBars, made at the first paint and shared by every chart.
		private static SolidBrush[]	brc;

		public void Clear()
		{
			// Replaces the list rather than emptying it. A reference taken earlier from Values
			// then points at a list that is no longer drawn.
			m_dpdValues = new DataPointDictionary();
			Invalidate();
		}

		public void ClearAll()
		{
			m_alSeries.Clear();
			Clear();
		}

		public void AddSeries(Series s)
		{
			m_alSeries.Add(s);
			Invalidate();
		}

		/// <summary>
		/// The series drawn: those added, or else Values in BarColor.
		/// </summary>
		private ArrayList DrawnSeries()
		{
			if(m_alSeries.Count > 0)
				return m_alSeries;
			Series s = new Series();
			s.m_dpdValues = m_dpdValues;
			s.SeriesColor = m_bar_color;
			ArrayList al = new ArrayList();
			al.Add(s);
			return al;
		}

		/// <summary>
		/// Starts from zero, so an empty list or one holding only negative values yields 0.
		/// </summary>
		private float CalculateMaxValue()
		{
			float		max=0, currvalue=0;

			foreach(Series s in DrawnSeries())
			foreach(PointObject p in s.m_dpdValues)
			{
				currvalue = p.param;

				if( currvalue > max )
					max = currvalue;
			}

			return max;
		}

		/// <summary>
		/// The control's Text is the chart's title, drawn as the heading.
		/// </summary>
		protected override void OnTextChanged(EventArgs e)
		{
			m_strHeading = Text;
			Invalidate();
			base.OnTextChanged(e);
		}

		public ChartType Type {
			get	{ return m_type; }
			set
			{
				m_type = value;
				Invalidate();
			}
		}

		/// <summary>
		/// For a line chart, fills the area under each line in its series colour.
		/// </summary>
		public bool FilledLine {
			get	{ return m_filled_line; }
			set
			{
				m_filled_line = value;
				Invalidate();
			}
		}

		/// <summary>
		/// True splits the Y axis into ten sections up to the largest value; false steps it by
		/// ScaleIntervals.
		/// </summary>
		public bool AutoYScale {
			get	{ return m_auto_y_scale; }
			set
			{
				m_auto_y_scale = value;
				Invalidate();
			}
		}

		/// <summary>
		/// The Y step in data units when AutoYScale is off.
		/// </summary>
		public int ScaleIntervals {
			get	{ return m_scale_intervals; }
			set
			{
				m_scale_intervals = value;
				Invalidate();
			}
		}

		/// <summary>
		/// Adding points through this list does not invalidate the control, so the host must call
		/// Invalidate or Refresh to see them. Entries must go through the two-argument Add, because
		/// drawing casts every entry to PointObject.
		/// </summary>
		public DataPointDictionary Values {
			get { return m_dpdValues; }
		}

		/// <summary>
		/// Returns the control's own field rather than the base value, so a parent's font is never
		/// inherited.
		/// </summary>
		public override Font Font {
			get	{ return m_fnt; }
			set
			{
				m_fnt = value;
				Invalidate();
			}
		}

		public Color BarColor {
			get	{ return m_bar_color; }
			set
			{
				m_bar_color = value;
				Invalidate();
			}
		}

		public bool DrawBarBorder {
			get	{ return m_draw_bar_border; }
			set
			{
				m_draw_bar_border = value;
				Invalidate();
			}
		}

		public Color BarBorderColor {
			get	{ return m_bar_border_color; }
			set
			{
				m_bar_border_color = value;
				Invalidate();
			}
		}

		public Color ChartBackColor {
			get	{ return m_chart_back_color; }
			set
			{
				m_chart_back_color = value;
				Invalidate();
			}
		}

		public bool DrawScaleLines {
			get	{ return m_draw_scale_lines; }
			set
			{
				m_draw_scale_lines = value;
				Invalidate();
			}
		}

		public Color ScaleLineColor {
			get	{ return m_scale_line_color; }
			set
			{
				m_scale_line_color = value;
				Invalidate();
			}
		}

		public bool DrawXValues {
			get	{ return m_draw_bottom_values; }
			set
			{
				m_draw_bottom_values = value;
				Invalidate();
			}
		}

		public bool DrawYValues {
			get	{ return m_draw_scale_values; }
			set
			{
				m_draw_scale_values = value;
				Invalidate();
			}
		}

		public bool MultiColoredBars {
			get	{ return m_multi_color; }
			set
			{
				m_multi_color = value;
				Invalidate();
			}
		}

        /// <summary>
        /// Paints the whole chart onto any Graphics after clearing it to BackColor, so it can also
        /// render to a bitmap or a printer.
        /// </summary>
        public void DrawColumnChart(Graphics g)
        {
            if(brc == null)
                brc = new SolidBrush[]
			{
				new SolidBrush(Color.Red),
				new SolidBrush(Color.Blue),
				new SolidBrush(Color.Green),
				new SolidBrush(Color.Yellow),
				new SolidBrush(Color.Orange),
				new SolidBrush(Color.Pink),
				new SolidBrush(Color.Brown),
				new SolidBrush(Color.Turquoise),
				new SolidBrush(Color.LimeGreen),
				new SolidBrush(Color.LightYellow),
				new SolidBrush(Color.OrangeRed),
				new SolidBrush(Color.Tan),
				new SolidBrush(Color.DarkBlue),
				new SolidBrush(Color.AliceBlue),
				new SolidBrush(Color.BlueViolet),
				new SolidBrush(Color.BurlyWood),
				new SolidBrush(Color.CadetBlue),
				new SolidBrush(Color.Chartreuse),
				new SolidBrush(Color.CornflowerBlue),
				new SolidBrush(Color.Cornsilk),
				new SolidBrush(Color.Crimson),
				new SolidBrush(Color.Cyan),
				new SolidBrush(Color.DarkBlue),
				new SolidBrush(Color.DarkCyan),
				new SolidBrush(Color.DarkGoldenrod),
				new SolidBrush(Color.DarkGray),
				new SolidBrush(Color.DarkGreen),
				new SolidBrush(Color.DarkKhaki),
				new SolidBrush(Color.DarkMagenta),
				new SolidBrush(Color.DarkOliveGreen),
				new SolidBrush(Color.DarkOrange),
				new SolidBrush(Color.DarkOrchid),
				new SolidBrush(Color.DarkRed),
				new SolidBrush(Color.DarkSalmon),
				new SolidBrush(Color.DarkSeaGreen),
				new SolidBrush(Color.DarkSlateBlue),
				new SolidBrush(Color.DarkSlateGray),
				new SolidBrush(Color.DarkTurquoise),
				new SolidBrush(Color.DarkViolet),
				new SolidBrush(Color.DeepPink),
				new SolidBrush(Color.DeepSkyBlue),
				new SolidBrush(Color.DimGray),
				new SolidBrush(Color.DodgerBlue),
				new SolidBrush(Color.Firebrick),
				new SolidBrush(Color.FloralWhite),
				new SolidBrush(Color.ForestGreen),
				new SolidBrush(Color.Fuchsia),
				new SolidBrush(Color.Gainsboro),
				new SolidBrush(Color.GhostWhite),
				new SolidBrush(Color.Gold),
				new SolidBrush(Color.Goldenrod),
				new SolidBrush(Color.Gray),
				new SolidBrush(Color.Green),
				new SolidBrush(Color.GreenYellow),
				new SolidBrush(Color.Honeydew),
				new SolidBrush(Color.HotPink),
				new SolidBrush(Color.IndianRed),
				new SolidBrush(Color.Indigo),
				new SolidBrush(Color.Ivory),
				new SolidBrush(Color.Khaki),
				new SolidBrush(Color.Lavender),
				new SolidBrush(Color.LavenderBlush),
				new SolidBrush(Color.LawnGreen),
				new SolidBrush(Color.LemonChiffon),
				new SolidBrush(Color.LightBlue),
				new SolidBrush(Color.LightCoral),
				new SolidBrush(Color.LightCyan),
				new SolidBrush(Color.LightGoldenrodYellow),
				new SolidBrush(Color.LightGray),
				new SolidBrush(Color.LightGreen),
				new SolidBrush(Color.LightPink),
				new SolidBrush(Color.LightSalmon),
				new SolidBrush(Color.LightSeaGreen),
				new SolidBrush(Color.LightSkyBlue),
				new SolidBrush(Color.LightSlateGray),
				new SolidBrush(Color.LightSteelBlue),
				new SolidBrush(Color.LightYellow),
				new SolidBrush(Color.Lime),
				new SolidBrush(Color.LimeGreen),
				new SolidBrush(Color.Linen),
				new SolidBrush(Color.Magenta),
				new SolidBrush(Color.Maroon),
				new SolidBrush(Color.MediumAquamarine),
				new SolidBrush(Color.MediumBlue),
				new SolidBrush(Color.MediumOrchid),
				new SolidBrush(Color.MediumPurple),
				new SolidBrush(Color.MediumSeaGreen),
				new SolidBrush(Color.MediumSlateBlue),
				new SolidBrush(Color.MediumSpringGreen),
				new SolidBrush(Color.MediumTurquoise),
				new SolidBrush(Color.MediumVioletRed),
				new SolidBrush(Color.MidnightBlue),
				new SolidBrush(Color.MintCream),
				new SolidBrush(Color.MistyRose),
				new SolidBrush(Color.Moccasin),
				new SolidBrush(Color.NavajoWhite),
				new SolidBrush(Color.Navy),
				new SolidBrush(Color.OldLace),
				new SolidBrush(Color.Olive),
				new SolidBrush(Color.OliveDrab),
				new SolidBrush(Color.Orange),
				new SolidBrush(Color.OrangeRed),
				new SolidBrush(Color.Orchid),
				new SolidBrush(Color.PaleGoldenrod),
				new SolidBrush(Color.PaleGreen),
				new SolidBrush(Color.PaleTurquoise),
				new SolidBrush(Color.PaleVioletRed),
				new SolidBrush(Color.PapayaWhip),
				new SolidBrush(Color.PeachPuff),
				new SolidBrush(Color.Peru),
				new SolidBrush(Color.Pink),
				new SolidBrush(Color.Plum),
				new SolidBrush(Color.PowderBlue),
				new SolidBrush(Color.Purple),
				new SolidBrush(Color.Red),
				new SolidBrush(Color.RosyBrown),
				new SolidBrush(Color.RoyalBlue),
				new SolidBrush(Color.SaddleBrown),
				new SolidBrush(Color.Salmon),
				new SolidBrush(Color.SandyBrown),
				new SolidBrush(Color.SeaGreen),
				new SolidBrush(Color.SeaShell),
				new SolidBrush(Color.Sienna),
				new SolidBrush(Color.Silver),
				new SolidBrush(Color.SkyBlue),
				new SolidBrush(Color.SlateBlue),
				new SolidBrush(Color.SlateGray),
				new SolidBrush(Color.Snow),
				new SolidBrush(Color.SpringGreen),
				new SolidBrush(Color.SteelBlue),
				new SolidBrush(Color.Tan),
				new SolidBrush(Color.Teal),
				new SolidBrush(Color.Thistle),
				new SolidBrush(Color.Tomato),
				new SolidBrush(Color.Turquoise),
				new SolidBrush(Color.Violet),
				new SolidBrush(Color.Wheat),
				new SolidBrush(Color.White),
				new SolidBrush(Color.WhiteSmoke),
				new SolidBrush(Color.Yellow),
				new SolidBrush(Color.YellowGreen)
			};
        
			int		chart_left_margin = 30;
			int		chart_top_margin = 25;
			int		chart_bottom_margin = 20;
			Rectangle rcChart;
			float	sectionheight;
			int		i=0;
			int		j=0;

			int		cntColor = 0;

			g.Clear(BackColor);

			if(!m_draw_bottom_values)
				chart_bottom_margin = 5;

			if(!m_draw_scale_values)
				chart_left_margin = 0;

			// The legend takes a strip at the bottom, under the X values.
			int iLegendHeight = DrawLegend(g, 0, false);

			// The top margin leaves room for headings: 0 with none, 12 with a heading only, 25
			// with both.
			if(m_strHeading == "")
				chart_top_margin = 0;
			else if( m_strSubHeading == "" )
				chart_top_margin = 12;

			//	Draw heading, if any
			if(m_strHeading != "")
			{
				sizeHeading = g.MeasureString(m_strHeading, m_fntHeading);
				fCenterX = (Width - sizeHeading.Width)/2;
				g.DrawString(m_strHeading, m_fntHeading, new SolidBrush(Color.Black),fCenterX, 0); 
			}
			if(m_strSubHeading != "")
			{
				SizeF sizeSub = g.MeasureString(m_strSubHeading, m_fntSubHeading);
				fCenterX = (Width - sizeSub.Width)/2;
				g.DrawString(m_strSubHeading, m_fntSubHeading, new SolidBrush(Color.Black),fCenterX, 0+sizeHeading.Height); 
			}


			//	Create rectangle
			rcChart = new Rectangle(chart_left_margin,
									chart_top_margin,
									Width-chart_left_margin,
									Height-chart_top_margin-chart_bottom_margin-iLegendHeight);
			g.FillRectangle(new SolidBrush(m_chart_back_color), rcChart);
			DrawLegend(g, rcChart.Bottom+chart_bottom_margin, true);

			i = 0;
			j = 0;
			// This height is used to centre each scale value vertically on its grid line.
			iFontLabelHeight = (int)g.MeasureString("01234567890", Font).Height;

			fMaxValue = CalculateMaxValue();
			// AutoYScale: with a maximum of 50, the eleven labels run 0, 5, ..., 50, each rounded
			// to three decimals. Otherwise the scale steps by ScaleIntervals up to the first step
			// at or above the maximum. An all-zero chart still gets a scale above 0.
			int iSections = iY_AXIS_SECTIONS;
			float fStepValue;
			if(m_auto_y_scale)
				fStepValue = (fMaxValue > 0 ? fMaxValue : iY_AXIS_SECTIONS)/iY_AXIS_SECTIONS;
			else
			{
				fStepValue = m_scale_intervals;
				iSections = Math.Max(1, (int)Math.Ceiling(fMaxValue/fStepValue));
			}
			float fScaleMax = iSections*fStepValue;
			sectionheight = (float)rcChart.Height/iSections;
			// Steps closer than a line of text get a label only every nth step.
			int iLabelEvery = Math.Max(1, (int)Math.Ceiling(iFontLabelHeight/sectionheight));

			for(int y = 0; y <= iSections; y++)
			{
				string strValue = string.Format( "{0}", Math.Round(y*fStepValue, 3) );
				j = (int)(rcChart.Bottom-(sectionheight * y));
				// Moves the label up by half its height so the text sits centred on line j.
				i = (int)(rcChart.Bottom-(sectionheight * y)-(iFontLabelHeight/2));

				if(i-rcChart.Height-chart_top_margin < 3)
					i+=3;

				if(i > rcChart.Height-3)
					i-=3;
			
				if(m_draw_scale_values && y % iLabelEvery == 0)
					g.DrawString(strValue, Font, new SolidBrush(Color.Black), 0, i);

				// The lines at the chart bottom (y = 0) and at the topmost step are left out.
				if(m_draw_scale_lines && y != iSections && y!=0)
					g.DrawLine(new Pen(m_scale_line_color), rcChart.Left, j, rcChart.Right-1, j);
			}

			// Bars take a column for every point of every series. A line chart's series share the
			// columns by position.
			ArrayList alSeries = DrawnSeries();
			int iColumns = 0;
			foreach(Series s in alSeries)
				iColumns = m_type == ChartType.Line ? Math.Max(iColumns, s.m_dpdValues.Count) : iColumns + s.m_dpdValues.Count;

			// With no values only the background and scale are drawn, and the column-width
			// division below never runs with a zero count.
			if(iColumns == 0)
				return;

			// X values that would overlap the one before are left out.
			float fLabelRight = float.MinValue;

			if(m_type == ChartType.Line)
			{
				DrawLines(g, alSeries, rcChart, iColumns, fScaleMax, ref fLabelRight);
				return;
			}

			int columnwidth;
			Rectangle rcColumn;

			// A width of 300 with four values and zero margin gives 75 px per column. Any
			// remainder of the integer division is left unused.
			columnwidth = (rcChart.Width - (iColumns+1) * m_column_margin)/iColumns;
			rcColumn = new Rectangle(0, 0, 
									 columnwidth, 0);

			int			currcolumn;

			foreach(Series s in alSeries)
			foreach(PointObject p in s.m_dpdValues)
			{
				// Column height is proportional to the top of the scale: with a chart height of 200
				// and a scale to 50, a value of 25 gives a 100 px column.
				currcolumn = (int)(p.param * (rcChart.Height / fScaleMax));

				rcColumn.Y = rcChart.Bottom - currcolumn;
				// Half the leftover width is added to centre the group. Width 302 with four 75 px
				// columns leaves 2 px, so the first column starts 1 px in, then one pixel further
				// left because of the -1.
				rcColumn.X = rcChart.Left + (rcChart.Width - (columnwidth * iColumns))/2 
						   + (cntColor+1) * m_column_margin + cntColor * columnwidth - 1;
				rcColumn.Height = currcolumn;
				
				// Bar n takes the nth brush of brc, so colours follow insertion order and start
				// again after the last brush.
				if(m_multi_color)
					g.FillRectangle(brc[cntColor % brc.Length], rcColumn);
				else
					g.FillRectangle(new SolidBrush(s.SeriesColor), rcColumn);

				if(m_draw_bar_border)
				{
					// DrawRectangle covers Height+1 rows. Shrinking the height by one keeps the
					// bottom outline on the bar's last filled row.
					rcColumn.Height -=1;
					g.DrawRectangle(new Pen(m_bar_border_color), rcColumn);
				}

				DrawXValue(g, p.name, rcColumn.X + rcColumn.Width/2f, rcChart.Bottom, ref fLabelRight);

				cntColor++;
			}
		}

		/// <summary>
		/// Draws one polyline per series in its colour, point k in the middle of column k, filled
		/// down to the axis when FilledLine is set. The X values come from the first series.
		/// </summary>
		private void DrawLines(Graphics g, ArrayList alSeries, Rectangle rcChart, int iColumns, float fScaleMax, ref float fLabelRight)
		{
			float fColumnWidth = (float)rcChart.Width/iColumns;

			foreach(Series s in alSeries)
			{
				int n = s.m_dpdValues.Count;
				PointF[] pts = new PointF[n];
				for(int k = 0; k < n; k++)
					pts[k] = new PointF(rcChart.Left + (k + 0.5f)*fColumnWidth,
										rcChart.Bottom - ((PointObject)s.m_dpdValues[k]).param * rcChart.Height / fScaleMax);

				if(n > 1 && m_filled_line)
				{
					PointF[] area = new PointF[n + 2];
					pts.CopyTo(area, 0);
					area[n] = new PointF(pts[n-1].X, rcChart.Bottom);
					area[n+1] = new PointF(pts[0].X, rcChart.Bottom);
					g.FillPolygon(new SolidBrush(s.SeriesColor), area);
				}
				else if(n > 1)
					g.DrawLines(new Pen(s.SeriesColor), pts);

				foreach(PointF pt in pts)
					g.FillRectangle(new SolidBrush(s.SeriesColor), pt.X - 1, pt.Y - 1, 3, 3);
			}

			int iPoint = 0;
			foreach(PointObject p in ((Series)alSeries[0]).m_dpdValues)
				DrawXValue(g, p.name, rcChart.Left + (iPoint++ + 0.5f)*fColumnWidth, rcChart.Bottom, ref fLabelRight);
		}

		/// <summary>
		/// Centres an X value on fCentre, 5 px below the chart. It is left out when it would
		/// overlap the value drawn before it, whose right edge is fLabelRight.
		/// </summary>
		private void DrawXValue(Graphics g, string name, float fCentre, int iChartBottom, ref float fLabelRight)
		{
			float fWidth = g.MeasureString(name, Font).Width;

			if(fCentre - fWidth/2 < fLabelRight)
				return;
			g.DrawString(name, Font, new SolidBrush(Color.Black), fCentre - fWidth/2, iChartBottom+5);
			fLabelRight = fCentre + fWidth/2;
		}

		/// <summary>
		/// Lays out the legend: a swatch and the label of each series that has a label, in rows
		/// across the width from top. Draws it only when bDraw is set, and returns its height.
		/// </summary>
		private int DrawLegend(Graphics g, int top, bool bDraw)
		{
			int iRow = (int)g.MeasureString("0", Font).Height;
			int x = 0, y = top;
			bool bAny = false;

			foreach(Series s in m_alSeries)
			{
				if(String.IsNullOrEmpty(s.SeriesLabel))
					continue;
				int w = iRow + (int)g.MeasureString(s.SeriesLabel, Font).Width + 4;
				if(x > 0 && x + w > Width)
				{
					x = 0;
					y += iRow;
				}
				if(bDraw)
				{
					g.FillRectangle(new SolidBrush(s.SeriesColor), x + 2, y + 2, iRow - 4, iRow - 4);
					g.DrawString(s.SeriesLabel, Font, new SolidBrush(Color.Black), x + iRow, y);
				}
				x += w;
				bAny = true;
			}
			return bAny ? y + iRow - top : 0;
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			DrawColumnChart(e.Graphics);
		}
	}
}
