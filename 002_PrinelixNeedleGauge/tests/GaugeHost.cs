/*
 * Hosts a gauge on a shown form the way a program would, pumps the message loop so painting and
 * timer ticks happen, renders the gauge to a bitmap, and closes and counts any other form that
 * opens meanwhile.
 */
using System;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using Prinelix.NeedleGauge;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Prinelix.NeedleGauge.Tests
{
	/// <summary>A form that hosts a gauge the way a program does, and closes every dialog the gauge opens.</summary>
	public sealed class GaugeHost : IDisposable
	{
		public readonly Form Form = new Form { ClientSize = new Size(300, 300) };
		public readonly NeedleGauge Gauge;
		public int DialogsClosed;
		private readonly System.Windows.Forms.Timer closer = new System.Windows.Forms.Timer { Interval = 50 };

		public GaugeHost(NeedleGauge gauge)
		{
			Gauge = gauge;
			Form.Controls.Add(gauge);
			closer.Tick += delegate
			{
				foreach(Form open in Application.OpenForms)
				{
					// Break after one close because closing removes the form from
					// Application.OpenForms mid-loop; further forms wait for later ticks.
					if(open != Form) { open.Close(); DialogsClosed++; break; }
				}
			};
			closer.Start();
			Form.Show();
			Pump();
		}

		public void Pump()
		{
			for(int i = 0; i < 10; i++) { Application.DoEvents(); Thread.Sleep(20); }
		}

		public Bitmap Render()
		{
			Bitmap b = new Bitmap(Gauge.Width, Gauge.Height);
			Gauge.DrawToBitmap(b, new Rectangle(0, 0, b.Width, b.Height));
			return b;
		}

		public void Dispose()
		{
			closer.Dispose();
			Form.Dispose();
		}
	}
}
