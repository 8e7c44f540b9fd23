using System;
using System.Drawing;
using System.Windows.Forms;
using Prinelix.NeedleGauge;

// A window with a gauge that has two zones, and a track bar that sets its Value.
static class Program
{
	[STAThread]
	static void Main()
	{
		Form form = new Form { Text = "Needle gauge example", ClientSize = new Size(260, 310) };
		NeedleGauge gauge = new NeedleGauge { Location = new Point(10, 10), Width = 240, TitleText = "Speed" };
		gauge.Zones.Add(new Zone { StartValue = 60, EndValue = 80, Color = Color.Gold });
		gauge.Zones.Add(new Zone { StartValue = 80, EndValue = 100, Color = Color.Red });
		TrackBar value = new TrackBar { Location = new Point(10, 255), Width = 240, Maximum = 100, TickFrequency = 10 };
		value.ValueChanged += delegate { gauge.Value = value.Value; };
		form.Controls.Add(gauge);
		form.Controls.Add(value);
		Application.Run(form);
	}
}
