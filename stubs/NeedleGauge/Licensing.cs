// Stand-in for the gauge vendor's licence check, which can't be had. It keeps the key that is set
// and always answers unlicensed, so the UNLICENSED overlay and the one-time dialog stay in force.
namespace Prinelix.NeedleGauge
{
	internal class Licensing
	{
		public Licensing(int version, string product, bool designMode)
		{
			DesignMode = designMode;
		}

		public bool DesignMode { get; set; }

		public string LicenceKey { get; set; } = "";

		public bool Licensed
		{
			get { return false; }
		}
	}
}
