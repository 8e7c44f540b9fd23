namespace Prinelix.NeedleGauge
{
	/// <summary>Straight keeps the needle's full width out to the tip; Tapered narrows it from the hub to the tip.</summary>
	public enum NeedleStyles
	{
		Straight,
		Tapered
	}

	public enum Shapes
	{
		Circular,
		Rectangular
	}

	/// <summary>Index marks drawn as lines or as filled circles.</summary>
	public enum IndexTypes
	{
		Line,
		Circles
	}

	/// <summary>The corner or side from which the background shading starts.</summary>
	public enum BackShadingOrigins
	{
		TopLeft,
		TopRight,
		BottomRight,
		BottomLeft,
		Left,
		Right,
		Top,
		Bottom
	}
}
