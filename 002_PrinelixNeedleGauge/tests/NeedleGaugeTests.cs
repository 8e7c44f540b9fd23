/*
 * Checks the gauge's visible behaviour through a GaugeHost: where the needle and zones are
 * painted, how Height and SweepAngle are forced, how Value, Minimum, Maximum and zone bounds are
 * clamped, and that an unlicensed gauge paints its overlay and opens one dialog. Pixel checks
 * sample points computed by DialPoint.
 */
using System;
using System.Drawing;
using Xunit;

namespace Prinelix.NeedleGauge.Tests
{
	public class NeedleGaugeTests
	{
		private static bool IsRed(Color c)
		{
			return c.R > 100 && c.G < 60 && c.B < 60;
		}

		// A point of the dial at the given angle (0 points left, 90 straight up) and radius.
		private static Point DialPoint(NeedleGauge g, double angle, double radius)
		{
			double r = angle / 57.29577951;
			// Centre is (Width/2, Width/2); subtracting cos sends 0 degrees left and subtracting
			// sin sends 90 degrees up, since y grows downward. Width 240, angle 90, radius 60
			// gives (120, 60).
			return new Point((int)(g.Width / 2 - Math.Cos(r) * radius), (int)(g.Width / 2 - Math.Sin(r) * radius));
		}

		[Fact]
		public void NeedleIsDrawnWhereValuePutsIt()
		{
			using(GaugeHost host = new GaugeHost(new NeedleGauge { Width = 240, NeedleThickness = 6 }))
			{
				NeedleGauge g = host.Gauge;
				// The expected pixels put value 0 at -45 degrees, 50 straight up and 100 at 225
				// degrees, a 270-degree sweep over the default 0 to 100.
				Point up = DialPoint(g, 90, 60), lowerLeft = DialPoint(g, -45, 60), lowerRight = DialPoint(g, 225, 60);
				g.Value = 50;
				using(Bitmap b = host.Render())
				{
					Assert.True(IsRed(b.GetPixel(up.X, up.Y)));
					Assert.False(IsRed(b.GetPixel(lowerLeft.X, lowerLeft.Y)));
				}
				g.Value = 0;
				using(Bitmap b = host.Render())
				{
					Assert.False(IsRed(b.GetPixel(up.X, up.Y)));
					Assert.True(IsRed(b.GetPixel(lowerLeft.X, lowerLeft.Y)));
				}
				g.Value = 100;
				using(Bitmap b = host.Render())
				{
					Assert.False(IsRed(b.GetPixel(up.X, up.Y)));
					Assert.True(IsRed(b.GetPixel(lowerRight.X, lowerRight.Y)));
				}
			}
		}

		[Fact]
		public void HeightFollowsWidthShapeAndSweep()
		{
			using(GaugeHost host = new GaugeHost(new NeedleGauge()))
			{
				NeedleGauge g = host.Gauge;
				g.Width = 240;
				g.Height = 50;
				// The requested height of 50 is replaced; the gauge sets Height itself from Width,
				// Shape and SweepAngle.
				Assert.Equal(235, g.Height);
				g.Shape = Shapes.Rectangular;
				Assert.Equal(130 + 74, g.Height);
				g.SweepAngle = 180;
				Assert.Equal(130, g.Height);
				g.SweepAngle = 400;
				// SweepAngle is clamped to between 20 and 270 degrees.
				Assert.Equal(270, g.SweepAngle);
				g.SweepAngle = 5;
				Assert.Equal(20, g.SweepAngle);
			}
		}

		[Fact]
		public void ValueIsClampedIntoTheRangeAndRaisesValueChanged()
		{
			using(GaugeHost host = new GaugeHost(new NeedleGauge()))
			{
				NeedleGauge g = host.Gauge;
				int raised = 0;
				g.ValueChanged += delegate { raised++; };
				g.Value = 150;
				Assert.Equal(100, g.Value);
				g.Value = -5;
				Assert.Equal(0, g.Value);
				Assert.Equal(2, raised);
				g.Value = 90;
				g.Maximum = 60;
				// Lowering Maximum below the current Value pulls Value down to it.
				Assert.Equal(60, g.Value);
				g.Minimum = 30;
				g.Value = 10;
				Assert.Equal(30, g.Value);
			}
		}

		[Fact]
		public void MinimumNotBelowMaximumIsRefused()
		{
			using(GaugeHost host = new GaugeHost(new NeedleGauge()))
			{
				NeedleGauge g = host.Gauge;
				// Assert.Throws needs exactly System.Exception, not a subclass; a refused bound
				// leaves both bounds unchanged.
				Assert.Throws<Exception>(() => g.Minimum = 100);
				Assert.Throws<Exception>(() => g.Maximum = -1);
				Assert.Equal(0, g.Minimum);
				Assert.Equal(100, g.Maximum);
			}
		}

		[Fact]
		public void ZonesAreDrawnAndClampedIntoTheRange()
		{
			using(GaugeHost host = new GaugeHost(new NeedleGauge { Width = 240 }))
			{
				NeedleGauge g = host.Gauge;
				Zone zone = new Zone { StartValue = 80, EndValue = 130, Color = Color.Blue };
				g.Zones.Add(zone);
				// Adding a zone clamps it to the gauge range; 80 to 130 becomes 80 to 100.
				Assert.Equal(100, zone.EndValue);
				// Between the arcs at value 87 (189.9 degrees), inside the zone and clear of the index marks.
				Point p = DialPoint(g, 189.9, 90);
				using(Bitmap b = host.Render())
				{
					Color c = b.GetPixel(p.X, p.Y);
					Assert.True(c.B > 200 && c.R < 60 && c.G < 60);
				}
				zone.StartValue = -20;
				Assert.Equal(0, zone.StartValue);
				g.Maximum = 50;
				Assert.Equal(50, zone.EndValue);
				Assert.Single(g.Zones);
			}
		}

		[Fact]
		public void UnlicensedShowsTheOverlayAndTheDialogOnce()
		{
			// A white background keeps the DimGray overlay text apart from the shading.
			using(GaugeHost host = new GaugeHost(new NeedleGauge { Width = 240, BackColorTopLeft = Color.White, BackColorBottomRight = Color.White }))
			{
				NeedleGauge g = host.Gauge;
				g.LicenceKey = "ABCD-1234";
				Assert.Equal("ABCD-1234", g.LicenceKey);
				Assert.False(g.Licensed);
				g.Invalidate();
				host.Pump();
				using(Bitmap b = host.Render())
				{
					bool grey = false;
					// The overlay's last line, UNLICENSED, sits just below the centre of the control.
					for(int x = 80; x < 160; x++)
						for(int y = g.Height / 2; y < g.Height / 2 + 30; y++)
							if(b.GetPixel(x, y).ToArgb() == Color.DimGray.ToArgb()) grey = true;
					Assert.True(grey);
				}
				host.Pump();
				// The gauge was painted more than once, yet only one dialog was closed.
				Assert.Equal(1, host.DialogsClosed);
			}
		}
	}
}
