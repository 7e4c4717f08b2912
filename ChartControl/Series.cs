using System;
using System.Drawing;

namespace ChartControl
{
	/// <summary>
	/// How a Chart draws its series: a bar per point, or a line per series.
	/// </summary>
	public enum ChartType
	{
		Bars,
		Line
	}

	/// <summary>
	/// One series of a Chart: a Y value and an X label per point, drawn in SeriesColor and named in
	/// the legend by SeriesLabel.
	/// </summary>
	public class Series
	{
		internal DataPointDictionary m_dpdValues = new DataPointDictionary();

		private Color m_series_color = Color.DarkBlue;
		private string m_strLabel = "";

		public Color SeriesColor {
			get	{ return m_series_color; }
			set	{ m_series_color = value; }
		}

		public string SeriesLabel {
			get	{ return m_strLabel; }
			set	{ m_strLabel = value; }
		}

		/// <summary>
		/// Adds a point: value on the Y axis, xLabel under it on the X axis.
		/// </summary>
		public void AddXY(double value, string xLabel)
		{
			m_dpdValues.Add(xLabel, (float)value);
		}
	}
}
