/*
 * xUnit tests that draw the Pie and Chart controls into a 232 by 180 bitmap and check the result
 * by counting pixels of an exact colour in a region. Counts compare ToArgb values, so blended edge
 * pixels of a near shade are not counted. For the pie, counts stop at x 132, where the 100 px
 * legend begins (232 - 100), so legend swatches never add to a slice's area.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Xunit;

namespace ChartControlTests
{
	public class ChartTests
	{
		// Draws the control at about the size the screens give it.
		static Bitmap Draw(Control c)
		{
			// Bounds are set before the bitmap is made, so c.Width and c.Height are already 232
			// and 180 when it is sized.
			c.Bounds = new Rectangle(0, 0, 232, 180);
			Bitmap bmp = new Bitmap(c.Width, c.Height);
			c.DrawToBitmap(bmp, new Rectangle(0, 0, c.Width, c.Height));
			return bmp;
		}

		// Pixels of a colour in each column x left of xEnd, above yEnd.
		static int[] CountPerColumn(Bitmap bmp, Color colour, int xEnd, int yEnd)
		{
			// One entry per column from 0 to xEnd - 1; rows run from 0 to yEnd - 1, so both ends
			// are exclusive.
			int[] n = new int[xEnd];
			for(int x = 0; x < xEnd; x++)
				for(int y = 0; y < yEnd; y++)
					if(bmp.GetPixel(x, y).ToArgb() == colour.ToArgb())
						n[x]++;
			return n;
		}

		static int Count(Bitmap bmp, Color colour, int xEnd, int yEnd)
		{
			int total = 0;
			foreach(int n in CountPerColumn(bmp, colour, xEnd, yEnd))
				total += n;
			return total;
		}

		/// <summary>
		/// The heading is non-empty and so pushes the pie down, while the empty sub heading takes
		/// no room.
		/// </summary>
		static PieControl.Pie NewPie(PieControl.Series s)
		{
			PieControl.Pie pie = new PieControl.Pie();
			pie.LegendWidth = 100;
			pie.PieResolution = 20;
			pie.LegendBackColor = SystemColors.Window;
			pie.Heading = "Summary by Categories";
			pie.SubHeading = "";
			pie.AddSeries(s);
			return pie;
		}

		[Fact]
		public void PieSlicesAreInProportionToTheirValues()
		{
			PieControl.Series s = new PieControl.Series();
			s.AddXY(90, "Chrg (75.00%)", Color.Blue);
			s.AddXY(30, "Non C (25.00%)", Color.Red);
			s.AddXY(0, "Pre (0.00%)", Color.Green);
			Bitmap bmp = Draw(NewPie(s));

			// Worked number: 90 / (90 + 30) = 0.75, and the range leaves room for the 20-point
			// polygon edges. The zero slice draws no wedge, and its swatch lies right of x 132, so
			// green must count 0.
			double blue = Count(bmp, Color.Blue, 132, 180), red = Count(bmp, Color.Red, 132, 180);
			Assert.InRange(blue/(blue + red), 0.72, 0.78);
			Assert.Equal(0, Count(bmp, Color.Green, 132, 180));
		}

		[Fact]
		public void PieTwoArgumentAddXYTakesTheCurrentSeriesColor()
		{
			PieControl.Series s = new PieControl.Series();
			s.SeriesColor = Color.Purple;
			s.AddXY(1.5, "Abcde... (1:30 hrs)");
			s.SeriesColor = Color.Teal;
			s.AddXY(1.5, "Other (1:30 hrs)");
			Bitmap bmp = Draw(NewPie(s));

			// The slices were added while SeriesColor was purple and then teal, so each has its
			// own colour. Two equal values of 1.5 should give each half the area.
			double purple = Count(bmp, Color.Purple, 132, 180), teal = Count(bmp, Color.Teal, 132, 180);
			Assert.InRange(purple/(purple + teal), 0.45, 0.55);
		}

		[Fact]
		public void EmptyOrAllZeroPieAndChartDrawWithoutDividingByZero()
		{
			PieControl.Series zero = new PieControl.Series();
			zero.AddXY(0, "Hours (0.00)", Color.Blue);
			// An all-zero series leaves dTotal at 0, but the p.value > 0 check skips every wedge,
			// so no division happens. The empty series draws with no slices at all.
			Assert.Equal(0, Count(Draw(NewPie(zero)), Color.Blue, 132, 180));
			Draw(NewPie(new PieControl.Series()));

			foreach(ChartControl.ChartType type in new ChartControl.ChartType[] { ChartControl.ChartType.Bars, ChartControl.ChartType.Line })
			{
				ChartControl.Series s = new ChartControl.Series();
				s.AddXY(0, "1");
				s.AddXY(0, "2");
				s.SeriesColor = Color.Red;
				ChartControl.Chart chart = NewChart(type, 0);
				chart.AddSeries(s);
				Bitmap bmp = Draw(chart);
				// A zero bar has no height; a zero line lies on the bottom of the chart.
				Assert.Equal(0, Count(bmp, Color.Red, 232, 140));
			}
		}

		static ChartControl.Chart NewChart(ChartControl.ChartType type, int scaleInterval)
		{
			ChartControl.Chart chart = new ChartControl.Chart();
			chart.ClearAll();
			chart.Type = type;
			// Only bars are drawn filled. A scale interval of 0 turns on automatic Y scaling.
			chart.FilledLine = type == ChartControl.ChartType.Bars;
			chart.Text = "Hours per day";
			chart.AutoYScale = scaleInterval == 0;
			chart.ScaleIntervals = scaleInterval;
			chart.BackColor = SystemColors.Window;
			chart.ChartBackColor = SystemColors.Window;
			chart.Font = new Font("Tahoma", 7, FontStyle.Regular);
			return chart;
		}

		[Fact]
		public void BarChartDrawsItsTitleAndABarPerPointInProportion()
		{
			ChartControl.Series s = new ChartControl.Series();
			s.AddXY(1.5, "1");
			s.AddXY(3, "2");
			s.AddXY(6.0, "3");
			s.SeriesColor = Color.RoyalBlue;
			ChartControl.Chart chart = NewChart(ChartControl.ChartType.Bars, 1);
			chart.AddSeries(s);
			Bitmap bmp = Draw(chart);

			// Each bar's height is the most RoyalBlue pixels in any of its columns.
			int[] heights = new int[3];
			// bar starts at -1 so that the first run of columns holding any RoyalBlue becomes bar
			// 0. A final value of 2 means exactly three separate runs.
			int bar = -1;
			bool inBar = false;
			foreach(int n in CountPerColumn(bmp, Color.RoyalBlue, 232, 180))
			{
				if(n > 0 && !inBar)
					bar++;
				inBar = n > 0;
				if(inBar)
					heights[bar] = Math.Max(heights[bar], n);
			}
			Assert.Equal(2, bar);
			// The values 1.5, 3 and 6 give height ratios of 2 and 4 to the first bar.
			Assert.InRange((double)heights[1]/heights[0], 1.9, 2.2);
			Assert.InRange((double)heights[2]/heights[0], 3.8, 4.4);

			// The title is dark text across the top middle.
			int dark = 0;
			// Counts pixels with brightness below 0.5 in x 40 to 139, y 0 to 9, the band where the
			// title is drawn.
			for(int x = 40; x < 140; x++)
				for(int y = 0; y < 10; y++)
					if(bmp.GetPixel(x, y).GetBrightness() < 0.5)
						dark++;
			Assert.True(dark > 20);
		}

		[Fact]
		public void LineChartDrawsEachSeriesByPositionWithALegendForLabelledSeries()
		{
			ChartControl.Series up = new ChartControl.Series(), down = new ChartControl.Series(), unlabelled = new ChartControl.Series();
			// up climbs from 1 to 8 and down falls from 8 to 1, so each is high only at one end of
			// the X axis. The green series stays at 0 and has no label.
			for(int day = 1; day <= 8; day++)
			{
				up.AddXY(day, day.ToString());
				down.AddXY(9 - day, day.ToString());
				unlabelled.AddXY(0, day.ToString());
			}
			up.SeriesColor = Color.Red;
			up.SeriesLabel = "Chargable";
			down.SeriesColor = Color.Blue;
			down.SeriesLabel = "Non Chargable";
			unlabelled.SeriesColor = Color.Green;
			ChartControl.Chart chart = NewChart(ChartControl.ChartType.Line, 1);
			chart.AddSeries(up);
			chart.AddSeries(down);
			chart.AddSeries(unlabelled);
			Bitmap bmp = Draw(chart);

			// High on the chart, the rising line is only right of its middle (x 131) and the
			// falling one only left of it.
			int[] red = CountPerColumn(bmp, Color.Red, 232, 50), blue = CountPerColumn(bmp, Color.Blue, 232, 50);
			Assert.True(Count(bmp, Color.Red, 232, 50) > 0 && Count(bmp, Color.Blue, 232, 50) > 0);
			for(int x = 0; x < 232; x++)
				Assert.Equal(0, x < 131 ? red[x] : blue[x]);
			// The legend strip at the bottom has a swatch for each labelled series only.
			Assert.True(Count(bmp, Color.Red, 232, 180) > Count(bmp, Color.Red, 232, 160));
			Assert.True(Count(bmp, Color.Blue, 232, 180) > Count(bmp, Color.Blue, 232, 160));
			Assert.Equal(Count(bmp, Color.Green, 232, 160), Count(bmp, Color.Green, 232, 180));
		}
	}
}
