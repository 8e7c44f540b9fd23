using System;
using System.Collections;
using System.Drawing;

namespace Prinelix.NeedleGauge
{
	/// <summary>A coloured band of the dial between StartValue and EndValue.</summary>
	public class Zone
	{
		private int m_StartValue;
		private int m_EndValue;
		private Color m_Color = Color.Red;

		internal event EventHandler Changed;

		public int StartValue
		{
			get { return m_StartValue; }
			set { m_StartValue = value; OnChanged(); }
		}

		public int EndValue
		{
			get { return m_EndValue; }
			set { m_EndValue = value; OnChanged(); }
		}

		public Color Color
		{
			get { return m_Color; }
			set { m_Color = value; OnChanged(); }
		}

		private void OnChanged()
		{
			if(Changed != null) Changed(this, EventArgs.Empty);
		}
	}

	/// <summary>The gauge's zones. ZoneChanged is raised when a zone is added or one of its values changes.</summary>
	public class ZoneCollection : CollectionBase
	{
		public event EventHandler ZoneChanged;

		public Zone this[int index]
		{
			get { return (Zone)List[index]; }
		}

		public int Add(Zone zone)
		{
			return List.Add(zone);
		}

		protected override void OnInsertComplete(int index, object value)
		{
			((Zone)value).Changed += new EventHandler(OnZoneChanged);
			OnZoneChanged(value, EventArgs.Empty);
		}

		private void OnZoneChanged(object sender, EventArgs e)
		{
			if(ZoneChanged != null) ZoneChanged(sender, e);
		}
	}
}
