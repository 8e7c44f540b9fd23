/*
 * A Windows Forms user control that draws an analogue dial: a background, a border, a title,
 * coloured zones, minor and major tick marks with numeric labels, index arcs, a hub and a two-tone
 * needle pointing at Value. The background is a shaded gradient or an image, clipped to a
 * rectangle, a circle or a half-disc. All geometry is scaled from the control's width. The height
 * is not free: CalcExtraHeight and SetHeight derive it from width, sweep angle and shape, and
 * SetBoundsCore forces it back whenever anything else resizes the control. Property setters store
 * a clamped value and then either invalidate the whole control or call DrawNeedle, which repaints
 * only the old and new needle areas from cached GraphicsPath objects. The Paint handler redraws
 * everything else on each paint and adds an unlicensed notice and a one-time message box when the
 * Licensing object reports no licence.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
using System.Drawing.Text;

namespace Prinelix.NeedleGauge
{
	/// <summary>
	/// Angles throughout are degrees with 0 pointing left, 90 straight up and 180 right, because
	/// each point is placed at centre minus cosine and sine times a radius; since screen Y grows
	/// downward, larger angles move clockwise on screen.
	/// </summary>
	[ToolboxBitmap(typeof(NeedleGauge))]
	public class NeedleGauge : System.Windows.Forms.UserControl
	{
		#region designer generated properties and methods
		/// <summary>
		/// Designer container; Dispose releases it only when it has been created.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public NeedleGauge()
		{
			// Set before InitializeComponent so the transparent back colour is in place before the
			// designer size and handlers are applied.
			this.BackColor = Color.Transparent;
			InitializeComponent();
			this.CurrentWidth = this.Width;
			// Both fonts start as new Font objects built from the control's own family and size,
			// so changing one does not affect the other.
			this.m_MajorIndexTextFont = new System.Drawing.Font(this.Font.FontFamily,this.Font.Size);
			this.m_TitleTextFont = new System.Drawing.Font(this.Font.FontFamily,this.Font.Size);
			this.m_Zones = new ZoneCollection();
			// Any change inside the zone collection comes back through OnZoneChanged, which clamps
			// zone values to the range and repaints.
			this.m_Zones.ZoneChanged += new System.EventHandler(this.OnZoneChanged);
			this.NeedlePath1 = new GraphicsPath();
			this.NeedlePath2 = new GraphicsPath();
			this.ExpandedNeedlePath = new GraphicsPath();
			// Double buffering plus user painting with all painting in WM_PAINT sends every draw
			// through NeedleGauge_Paint into an off-screen buffer, which keeps the needle from
			// flickering as it moves.
			this.SetStyle(ControlStyles.DoubleBuffer, true);
			this.SetStyle(ControlStyles.AllPaintingInWmPaint, true);
			this.SetStyle(ControlStyles.UserPaint, true);
			// Until these two calls run FixedHeight is 0, and SetBoundsCore applies that to any
			// size set earlier, including the one in InitializeComponent; afterwards the height
			// matches the width and shape, for example 235 for a 240 wide circular gauge.
			this.CalcExtraHeight();
			this.SetHeight();
			// Starts empty so the first Invalidate inside the TitleText setter covers nothing; the
			// setter then measures the title against the height fixed just above.
			this.TitleTextRectangle = new Rectangle(0,0,0,0);
			this.TitleText = "TitleText";
			this.Invalidate();
			// Built directly rather than through DrawNeedle because there is no earlier needle
			// area to invalidate; with the default Value of 0 and a 270 degree sweep the needle
			// points down-left at -45 degrees.
			CalculateNeedlePaths();
			CalculateExpandedNeedlePath();
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Only on an explicit dispose are the three cached needle paths released; the paint
			// handler relies on them until then.
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
				NeedlePath1.Dispose();
				NeedlePath2.Dispose();
				ExpandedNeedlePath.Dispose();
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Designer code: default size 240 by 168 and the Resize, Load and Paint handlers; the 168
		/// height does not survive because SetBoundsCore substitutes FixedHeight.
		/// </summary>
		private void InitializeComponent()
		{
			// 
			// NeedleGauge
			// 
			this.Name = "NeedleGauge";
			this.Size = new System.Drawing.Size(240,168);
			this.Resize += new System.EventHandler(this.NeedleGauge_Resize);
			this.Load += new System.EventHandler(this.NeedleGauge_Load);
			this.Paint += new System.Windows.Forms.PaintEventHandler(this.NeedleGauge_Paint);
		}
		#endregion

		/// <summary>
		/// Backing delegate for ValueChanged; it is null when nobody has subscribed, which the
		/// Value setter checks before invoking it.
		/// </summary>
		private System.EventHandler m_ValueChanged;
		/// <summary>
		/// Explicit accessors keep the combined delegate list in m_ValueChanged so the Value setter
		/// can raise the event directly.
		/// </summary>
		public event System.EventHandler ValueChanged
		{
			add 
			{
				this.m_ValueChanged = (EventHandler) Delegate.Combine(m_ValueChanged, value);
			}
			remove
			{
				this.m_ValueChanged = (EventHandler) Delegate.Remove(this.m_ValueChanged, value);
			}
		}

		#region painting routines
		private string m_TitleText = "TitleText";
		private float m_Min;
		/// <summary>
		/// The range defaults to 0..100 and is stored as float although Minimum and Maximum expose
		/// int.
		/// </summary>
		private float m_Max = 100;
		private float m_Value;
		/// <summary>
		/// Sweep in degrees, kept between 20 and 270 by the SweepAngle setter.
		/// </summary>
		private float m_SweepAngle = 270;
		private float m_MajorIndexInterval = 10;
		private float m_MinorIndexInterval = 5;
		private int m_NeedleThickness = 4;
		private int m_MajorIndexThickness = 3;
		private int m_MinorIndexThickness = 1;
		private int m_OuterArcThickness = 1;
		private int m_InnerArcThickness;
		private Color m_NeedleColor = Color.Red;
		private Color m_MajorIndexColor = Color.Black;
		private Color m_MinorIndexColor = Color.Black;
		private Color m_TitleTextColor = Color.Black;
		private Color m_OuterArcColor = Color.Black;
		private Color m_InnerArcColor = Color.Black;
		private Color m_HubColor = Color.Black;
		private Color m_BackColorTopLeft = Color.White;
		private Color m_BackColorBottomRight = SystemColors.Control;
		private bool m_AntiAliasing = true;
		private BorderStyle m_BorderStyle = BorderStyle.Fixed3D;
		private Color m_MajorIndexTextColor = Color.Black;
		private bool m_ShowMajorIndexText = true;
		/// <summary>
		/// These percentages are of the control's width; a diameter percentage is halved to get a
		/// radius, so 88 gives an outer arc radius of 0.44 × width.
		/// </summary>
		private int m_MajorIndexTextDiameterPct = 70;
		private int m_OuterArcDiameterPct = 88;
		private int m_InnerArcDiameterPct = 70;
		private int m_MajorIndexLengthPct = 5;
		private int m_MinorIndexLengthPct = 3;
		private int m_NeedleLengthPct = 44;
		private int m_HubDiameterPct = 3;
		/// <summary>
		/// Percentage of the control's height, not its width, used by CalculateTitleTextRectangle.
		/// </summary>
		private int m_TitleTextVerticalLocationPct = 30;
		private NeedleStyles m_NeedleStyle = NeedleStyles.Straight;
		private Shapes m_Shape = Shapes.Circular;
		private IndexTypes m_IndexType = IndexTypes.Line;
		private BackShadingOrigins m_BackShadingOrigin = BackShadingOrigins.TopLeft;
		private System.Drawing.Font m_MajorIndexTextFont;
		private System.Drawing.Font m_TitleTextFont;
		private ZoneCollection m_Zones;
		/// <summary>
		/// Set by SetHeight while it assigns Height, so SetBoundsCore lets that one height through
		/// and a nested Resize does not run SetHeight again.
		/// </summary>
		private bool ResizingInternally = false;
		/// <summary>
		/// The needle is split lengthwise into these two halves, which the paint handler fills in a
		/// full and a shaded colour to give a lit edge.
		/// </summary>
		private GraphicsPath NeedlePath1;
		private GraphicsPath NeedlePath2;
		/// <summary>
		/// A slightly larger outline around the needle, used only to invalidate the area the needle
		/// covered before it moves.
		/// </summary>
		private GraphicsPath ExpandedNeedlePath;
		/// <summary>
		/// Created on first use by the LicenceKey accessors or the Load handler; the paint handler
		/// and Licensed read it.
		/// </summary>
		private Licensing Licence;
		private SmoothingMode OriginalSmoothingMode;
		private SmoothingMode CurrentSmoothingMode;
		private float CurrentWidth;
		/// <summary>
		/// The height SetBoundsCore imposes on every outside resize; computed by SetHeight.
		/// </summary>
		private int FixedHeight;
		/// <summary>
		/// Pixels added below the base height when the sweep exceeds 180 degrees, so the lower part
		/// of the dial fits.
		/// </summary>
		private float ExtraHeight = 0;
		/// <summary>
		/// True only while the SweepAngle setter calls SetHeight, so the resulting Resize event
		/// skips its own recalculation.
		/// </summary>
		private bool SweepAngleChanging = false;
		/// <summary>
		/// Where the title is drawn; also the area invalidated when the title changes.
		/// </summary>
		private Rectangle TitleTextRectangle;
		private Image m_BackgroundImage;
		/// <summary>
		/// Keeps the unlicensed message box to one showing per control instance.
		/// </summary>
		private bool UnlicensedDialogShown = false;

		/// <summary>
		/// Drawing order is fixed: background, border, title, zones, minor ticks, major ticks,
		/// labels, arcs, hub, needle, notice; each later layer paints over the earlier ones, so
		/// ticks sit on top of zones and the needle over the hub.
		/// </summary>
		private void NeedleGauge_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			// Centres the sweep on the vertical: 270 degrees gives a start of -45 and an end of
			// 225, while 20 degrees gives 80 to 100.
			double dblSweepStart = (180-m_SweepAngle)/2;
			double dblEnd = dblSweepStart+m_SweepAngle;
			// Width/2 is integer division before conversion; the centre Y also comes from the
			// width, so the dial circle sits in the top width-by-width square, at (120,120) for a
			// 240 wide control.
			double dblCentreX = this.Width/2;
			double dblCentreY = this.Width/2;
			// Fractions of width: 88 percent becomes 0.44, which is 105.6 pixels at width 240.
			double dblOuterArcRadius = OuterArcDiameterPct/(double)100/2;
			double dblInnerArcRadius = InnerArcDiameterPct/(double)100/2;
			double dblMajorIndexLength = MajorIndexLengthPct/(double)100;
			double dblMinorIndexLength = MinorIndexLengthPct/(double)100;
			Graphics G = e.Graphics;
			// Saved before switching to high-quality smoothing when AntiAliasing is on.
			OriginalSmoothingMode = G.SmoothingMode;
			if(m_AntiAliasing) G.SmoothingMode = SmoothingMode.HighQuality;
			// A background image replaces the gradient entirely; how it is placed depends on
			// shape, sweep and BackgroundImageLayout.
			if(m_BackgroundImage != null)
			{
				if(m_Shape == Shapes.Rectangular)
				{
					switch(BackgroundImageLayout)
					{
						case ImageLayout.Tile:
							// The texture brush repeats the image from the control's origin across
							// the whole client area.
							TextureBrush B = new TextureBrush(m_BackgroundImage);
							G.FillRectangle(B,this.ClientRectangle);
							B.Dispose();
							break;

						case ImageLayout.None:
							G.DrawImage(this.m_BackgroundImage,0,0,m_BackgroundImage.Width,m_BackgroundImage.Height);
							break;

						case ImageLayout.Stretch:
							G.DrawImage(this.m_BackgroundImage,0,0,this.Width,this.Height);
							break;

						case ImageLayout.Center:
							// Integer halves place the image's centre on the control's centre; an
							// image larger than the control gets negative offsets and is cropped.
							G.DrawImage(this.m_BackgroundImage,(this.Width/2)-(m_BackgroundImage.Width/2),(this.Height/2)-(m_BackgroundImage.Height/2),m_BackgroundImage.Width,m_BackgroundImage.Height);
							break;

						case ImageLayout.Zoom:
							float fltImageWidth = 0;
							float fltImageHeight = 0;
							int intImageX = 0;
							int intImageY = 0;

							// Comparing height-to-width ratios picks the side that limits the fit:
							// a 200×100 image (0.5) in a 240×235 control (about 0.98) fills the
							// width at 240×120 and sits at y = 117 − 60 = 57.
							float imgAspect = (float)m_BackgroundImage.Height / (float)m_BackgroundImage.Width;
							float dspAspect = (float)this.Height / (float)this.Width;
							if (imgAspect < dspAspect)
							{
								fltImageWidth = this.Width;
								fltImageHeight = fltImageWidth * imgAspect;
								intImageX = 0;
								intImageY = (int)((this.Height/2) - (fltImageHeight/2));
							}
							else
							{
								fltImageHeight = this.Height;
								fltImageWidth = fltImageHeight / imgAspect;
								intImageX = (int)((this.Width/2) - (fltImageWidth / 2));
								intImageY = 0;
							}
							G.DrawImage(this.m_BackgroundImage,intImageX,intImageY,fltImageWidth,fltImageHeight);
							break;
					}
				}
				else
				{
					// A circular gauge sweeping more than 180 degrees uses the full ellipse
					// inscribed in the client rectangle as its background shape.
					if(m_SweepAngle > 180)
					{
						switch(this.BackgroundImageLayout)
						{
							case ImageLayout.Tile:
								TextureBrush BT = new TextureBrush(m_BackgroundImage);
								G.FillEllipse(BT,this.ClientRectangle);
								BT.Dispose();
								break;

							case ImageLayout.None:
								// The brush is tiled from the origin but the region is the image's
								// own rectangle intersected with the ellipse, so one natural-size
								// copy at the top-left shows only inside the circle.
								TextureBrush B = new TextureBrush(m_BackgroundImage,new Rectangle(0,0,m_BackgroundImage.Width,m_BackgroundImage.Height));
								GraphicsPath APath = new GraphicsPath();
								GraphicsPath SPath = new GraphicsPath();
								Region ClipRegion;
								APath.AddEllipse(this.ClientRectangle);
								SPath.AddRectangle(new Rectangle(0,0,m_BackgroundImage.Width,m_BackgroundImage.Height));
								ClipRegion = new Region(SPath);
								ClipRegion.Intersect(APath);
								G.FillRegion(B,ClipRegion);
								B.Dispose();
								APath.Dispose();
								SPath.Dispose();
								ClipRegion.Dispose();
								break;

							case ImageLayout.Stretch:
								// A copy scaled to the control size, used as a texture anchored at
								// the origin, makes exactly one stretched image fill the ellipse.
								Bitmap Bmp = new Bitmap(m_BackgroundImage,this.Width,this.Height);
								TextureBrush BS = new TextureBrush(Bmp);
								G.FillEllipse(BS,this.ClientRectangle);
								BS.Dispose();
								Bmp.Dispose();
								break;

							case ImageLayout.Center:
								// The clip is the image rectangle intersected with the ellipse;
								// the previous clip is saved and restored so later drawing is not
								// confined to the image.
								int intImageX = (this.Width/2)-(m_BackgroundImage.Width/2);
								int intImageY = (this.Height/2)-(m_BackgroundImage.Height/2);
								Rectangle BR = new Rectangle(intImageX,intImageY,m_BackgroundImage.Width,m_BackgroundImage.Height);
								GraphicsPath APathC = new GraphicsPath();
								GraphicsPath SPathC = new GraphicsPath();
								APathC.AddEllipse(this.ClientRectangle);
								SPathC.AddRectangle(BR);
								Region ClipRegionC = new Region(SPathC);
								ClipRegionC.Intersect(APathC);
								Region SaveRegionC = G.Clip;
								G.Clip = ClipRegionC;
								G.DrawImage(m_BackgroundImage,BR);
								G.Clip = SaveRegionC;
								ClipRegionC.Dispose();
								SPathC.Dispose();
								APathC.Dispose();
								SaveRegionC.Dispose();
								break;

							case ImageLayout.Zoom:
								float fltImageWidth = 0;
								float fltImageHeight = 0;
								int intZoomX = 0;
								int intZoomY = 0;

								// Same fit calculation as the rectangular zoom, then clipped to
								// the ellipse.
								float imgAspect = (float)m_BackgroundImage.Height / (float)m_BackgroundImage.Width;
								float dspAspect = (float)this.Height / (float)this.Width;
								if (imgAspect < dspAspect)
								{
									fltImageWidth = this.Width;
									fltImageHeight = fltImageWidth * imgAspect;
									intZoomX = 0;
									intZoomY = (int)((this.Height/2) - (fltImageHeight/2));
								}
								else
								{
									fltImageHeight = this.Height;
									fltImageWidth = fltImageHeight / imgAspect;
									intZoomX = (int)((this.Width/2) - (fltImageWidth / 2));
									intZoomY = 0;
								}
								GraphicsPath APathZ = new GraphicsPath();
								APathZ.AddEllipse(this.ClientRectangle);
								Region ClipRegionZ = new Region(APathZ);
								Region SaveRegionZ = G.Clip;
								G.Clip = ClipRegionZ;
								G.DrawImage(this.m_BackgroundImage,intZoomX,intZoomY,fltImageWidth,fltImageHeight);
								G.Clip = SaveRegionZ;
								APathZ.Dispose();
								ClipRegionZ.Dispose();
								SaveRegionZ.Dispose();
								break;
						}
					}
					else if(m_SweepAngle <= 180)
					{
						// With 180 degrees or less the shape is the upper half of the
						// width-by-width circle plus a rectangle from the centre row down to the
						// bottom; at 240×130 the half-disc ends at y = 120 and the rectangle
						// covers rows 119 to 129.
						switch(this.BackgroundImageLayout)
						{
							case ImageLayout.Tile:
								TextureBrush BT = new TextureBrush(m_BackgroundImage);
								// The cast happens before the doubling, so a centre of 120 gives a
								// 240 high bounding box whose top half is the pie.
								Rectangle RT = new Rectangle(0,0,this.Width,(int)dblCentreY*2);
								G.FillPie(BT,RT,180,180);
								RT.X = 0;
								// Starting one row above the centre makes the rectangle overlap
								// the pie's straight edge.
								RT.Y = (int)dblCentreY-1;
								RT.Width = this.Width;
								RT.Height = this.Height-(int)dblCentreY;
								G.FillRectangle(BT,RT);
								BT.Dispose();
								break;

							case ImageLayout.None:
								// The clip is the union of the half-disc and the lower rectangle,
								// and the image is drawn at natural size from the origin inside
								// it.
								GraphicsPath APath = new GraphicsPath();
								Rectangle RA = new Rectangle(0,0,this.Width,(int)dblCentreY*2);
								APath.AddPie(RA,180,180);
								RA.X = 0;
								RA.Y = (int)dblCentreY-1;
								RA.Width = this.Width;
								RA.Height = this.Height-(int)dblCentreY;
								GraphicsPath SPath = new GraphicsPath();
								SPath.AddRectangle(RA);
								Region ClipRegion = new Region(APath);
								ClipRegion.Union(SPath);
								Region SaveRegion = G.Clip;
								G.Clip = ClipRegion;
								G.DrawImage(m_BackgroundImage,0,0,m_BackgroundImage.Width,m_BackgroundImage.Height);
								G.Clip = SaveRegion;
								APath.Dispose();
								SPath.Dispose();
								ClipRegion.Dispose();
								break;

							case ImageLayout.Center:
								// Centred on the control, then clipped to the same half-disc and
								// rectangle union.
								int intImageX = (this.Width/2)-(m_BackgroundImage.Width/2);
								int intImageY = (this.Height/2)-(m_BackgroundImage.Height/2);
								GraphicsPath APathC = new GraphicsPath();
								Rectangle RC = new Rectangle(0,0,this.Width,(int)dblCentreY*2);
								APathC.AddPie(RC,180,180);
								RC.X = 0;
								RC.Y = (int)dblCentreY-1;
								RC.Width = this.Width;
								RC.Height = this.Height-(int)dblCentreY;
								GraphicsPath SPathC = new GraphicsPath();
								SPathC.AddRectangle(RC);
								Region ClipRegionC = new Region(APathC);
								ClipRegionC.Union(SPathC);
								Region SaveRegionC = G.Clip;
								G.Clip = ClipRegionC;
								G.DrawImage(m_BackgroundImage,intImageX,intImageY,m_BackgroundImage.Width,m_BackgroundImage.Height);
								G.Clip = SaveRegionC;
								APathC.Dispose();
								SPathC.Dispose();
								ClipRegionC.Dispose();
								break;

							case ImageLayout.Stretch:
								// Stretched to the full client size and clipped to the half-disc
								// and rectangle union.
								GraphicsPath APathS = new GraphicsPath();
								Rectangle RS = new Rectangle(0,0,this.Width,(int)dblCentreY*2);
								APathS.AddPie(RS,180,180);
								RS.X = 0;
								RS.Y = (int)dblCentreY-1;
								RS.Width = this.Width;
								RS.Height = this.Height-(int)dblCentreY;
								GraphicsPath SPathS = new GraphicsPath();
								SPathS.AddRectangle(RS);
								Region ClipRegionS = new Region(APathS);
								ClipRegionS.Union(SPathS);
								Region SaveRegionS = G.Clip;
								G.Clip = ClipRegionS;
								G.DrawImage(m_BackgroundImage,0,0,this.Width,this.Height);
								G.Clip = SaveRegionS;
								APathS.Dispose();
								SPathS.Dispose();
								ClipRegionS.Dispose();
								break;

							case ImageLayout.Zoom:
								// Same zoom fit as the other shapes, clipped to the half-disc and
								// rectangle union.
								float fltImageWidth = 0;
								float fltImageHeight = 0;
								int intZoomX = 0;
								int intZoomY = 0;

								float imgAspect = (float)m_BackgroundImage.Height / (float)m_BackgroundImage.Width;
								float dspAspect = (float)this.Height / (float)this.Width;
								if (imgAspect < dspAspect)
								{
									fltImageWidth = this.Width;
									fltImageHeight = fltImageWidth * imgAspect;
									intZoomX = 0;
									intZoomY = (int)((this.Height/2) - (fltImageHeight/2));
								}
								else
								{
									fltImageHeight = this.Height;
									fltImageWidth = fltImageHeight / imgAspect;
									intZoomX = (int)((this.Width/2) - (fltImageWidth / 2));
									intZoomY = 0;
								}
								GraphicsPath APathZ = new GraphicsPath();
								Rectangle RZ = new Rectangle(0,0,this.Width,(int)dblCentreY*2);
								APathZ.AddPie(RZ,180,180);
								RZ.X = 0;
								RZ.Y = (int)dblCentreY-1;
								RZ.Width = this.Width;
								RZ.Height = this.Height-(int)dblCentreY;
								GraphicsPath SPathZ = new GraphicsPath();
								SPathZ.AddRectangle(RZ);
								Region ClipRegionZ = new Region(APathZ);
								ClipRegionZ.Union(SPathZ);
								Region SaveRegionZ = G.Clip;
								G.Clip = ClipRegionZ;
								G.DrawImage(m_BackgroundImage,intZoomX,intZoomY,fltImageWidth,fltImageHeight);
								G.Clip = SaveRegionZ;
								APathZ.Dispose();
								SPathZ.Dispose();
								ClipRegionZ.Dispose();
								break;
						}
					}
				}
			}
			else
			{
				// The gradient runs from BackColorTopLeft at the chosen origin point out to
				// BackColorBottomRight at the rectangle's edges.
				Color[] SurroundColors = new Color[1];
				SurroundColors[0] =  this.m_BackColorBottomRight;
				GraphicsPath p = new GraphicsPath();
				p.AddRectangle(this.ClientRectangle);
				PathGradientBrush pgb = new PathGradientBrush(p);
				pgb.CenterColor = this.m_BackColorTopLeft;
				pgb.SurroundColors = SurroundColors;
				// Two chains set the origin: the first handles corners, the second sides; each
				// value of BackShadingOrigin matches at most one branch.
				if(this.m_BackShadingOrigin == BackShadingOrigins.TopLeft)
				{
					pgb.CenterPoint = new PointF(0,0);
				}
				else if(this.m_BackShadingOrigin == BackShadingOrigins.TopRight)
				{
					pgb.CenterPoint = new PointF(this.Width,0);
				}
				else if(this.m_BackShadingOrigin == BackShadingOrigins.BottomRight)
				{
					pgb.CenterPoint = new PointF(this.Width,this.Height);
				}
				else if(this.m_BackShadingOrigin == BackShadingOrigins.BottomLeft)
				{
					pgb.CenterPoint = new PointF(0,this.Height);
				}
				if(this.m_BackShadingOrigin == BackShadingOrigins.Left)
				{
					pgb.CenterPoint = new PointF(0,this.Height/2);
				}
				else if(this.m_BackShadingOrigin == BackShadingOrigins.Right)
				{
					pgb.CenterPoint = new PointF(this.Width,this.Height/2);
				}
				else if(this.m_BackShadingOrigin == BackShadingOrigins.Top)
				{
					pgb.CenterPoint = new PointF(this.Width/2,0);
				}
				else if(this.m_BackShadingOrigin == BackShadingOrigins.Bottom)
				{
					pgb.CenterPoint = new PointF(this.Width/2,this.Height);
				}

				// The gradient fills the same outline as the image branch: rectangle, full
				// ellipse, or half-disc plus rectangle.
				if(this.m_Shape == Shapes.Rectangular)
				{
					G.FillRectangle(pgb,this.ClientRectangle);
				}
				else
				{
					if(m_SweepAngle > 180)
					{
						G.FillEllipse(pgb,this.ClientRectangle);
					}
					else if (m_SweepAngle <= 180)
					{
						// Half-disc of the width-by-width circle plus a rectangle overlapping its
						// flat edge by one row, as in the image branch.
						Rectangle r = new Rectangle(0,0,this.Width,(int)dblCentreY*2);
						G.FillPie(pgb,r,180,180);
						r.X = 0;
						r.Y = (int)dblCentreY-1;
						r.Width = this.Width;
						r.Height = this.Height-(int)dblCentreY;
						G.FillRectangle(pgb,r);
					}
				}
				pgb.Dispose();
				p.Dispose();
			}
			// Single-pixel rectangle border drawn with default smoothing so the lines land on
			// whole pixels; high quality is restored afterwards only when AntiAliasing is on.
			if(this.m_BorderStyle == BorderStyle.FixedSingle && this.m_Shape == Shapes.Rectangular)
			{
				G.SmoothingMode = SmoothingMode.Default;
				Pen P = new Pen(SystemColors.WindowFrame,1);
				G.DrawLine(P,0,0,this.Width,0);
				G.DrawLine(P,0,0,0,this.Height);
				// The right and bottom lines use Width−1 and Height−1, the last pixel column and
				// row.
				G.DrawLine(P,this.Width-1,0,this.Width-1,this.Height);
				G.DrawLine(P,0,this.Height-1,this.Width,this.Height-1);
				P.Dispose();
				if(m_AntiAliasing) G.SmoothingMode = SmoothingMode.HighQuality;
			}
			else if(this.m_BorderStyle == BorderStyle.FixedSingle && this.m_Shape == Shapes.Circular && this.m_SweepAngle > 180)
			{
				Pen PC = new Pen(SystemColors.WindowFrame,1);
				// One-pixel ellipse inscribed in the client area, its size reduced by one so the
				// right and bottom edges stay visible.
				G.DrawEllipse(PC,0,0,this.Width-1,this.Height-1);
				PC.Dispose();
			}
			else if(this.m_BorderStyle == BorderStyle.FixedSingle && this.m_Shape == Shapes.Circular && this.m_SweepAngle <= 180)
			{
				Pen P = new Pen(SystemColors.WindowFrame,1);
				// Half-disc border: top arc of the circle, a bottom line, and two side lines from
				// the centre row down.
				G.DrawArc(P,0,0,this.Width-1,((float)dblCentreY-1)*2,180,180);
				G.DrawLine(P,0,this.Height-1,this.Width,this.Height-1);
				G.DrawLine(P,0,(float)dblCentreY,0,this.Height-1);
				G.DrawLine(P,this.Width-1,(float)dblCentreY,this.Width-1,this.Height-1);
				P.Dispose();
			}
			// Sunken rectangle: two darker lines along top and left and two lighter lines along
			// bottom and right.
			if(this.m_BorderStyle == BorderStyle.Fixed3D && this.m_Shape == Shapes.Rectangular)
			{
				G.SmoothingMode = SmoothingMode.Default;
				Pen P = new Pen(SystemColors.ControlDark,1);
				G.DrawLine(P,0,0,this.Width,0);
				G.DrawLine(P,0,0,0,this.Height);
				P.Color = SystemColors.WindowFrame;
				G.DrawLine(P,1,1,this.Width,1);
				G.DrawLine(P,1,1,1,this.Height);
				P.Color = SystemColors.ControlLight;
				G.DrawLine(P,this.Width-2,1,this.Width-2,this.Height);
				G.DrawLine(P,1,this.Height-2,this.Width,this.Height-2);
				P.Color = SystemColors.ControlLightLight;
				G.DrawLine(P,0,this.Height-1,this.Width,this.Height-1);
				G.DrawLine(P,this.Width-1,0,this.Width-1,this.Height);
				P.Dispose();
				if(m_AntiAliasing) G.SmoothingMode = SmoothingMode.HighQuality;
			}
			else if(this.m_BorderStyle == BorderStyle.Fixed3D && this.m_Shape == Shapes.Circular && this.m_SweepAngle > 180)
			{
				// Both brushes shade diagonally at 45 degrees; the darker pair draws the inner
				// ellipse and the lighter pair the outer one, giving a recessed rim.
				LinearGradientBrush BR = new LinearGradientBrush(this.ClientRectangle,SystemColors.ControlDark,SystemColors.ControlLightLight,45);
				LinearGradientBrush BD = new LinearGradientBrush(this.ClientRectangle,SystemColors.ControlDarkDark,SystemColors.ControlLight,45);
				Pen P = new Pen(BD);
				G.DrawEllipse(P,1,1,this.Width-2,this.Height-2);
				P.Brush = BR;
				G.DrawEllipse(P,0,0,this.Width-1,this.Height-1);
				BR.Dispose();
				BD.Dispose();
				P.Dispose();
			}
			else if(this.m_BorderStyle == BorderStyle.Fixed3D && this.m_Shape == Shapes.Circular && this.m_SweepAngle <= 180)
			{
				// Half-disc version of the 3D rim: the dark gradient draws the outer arc and
				// sides, the light gradient an arc and sides one pixel in, then solid lines close
				// the bottom.
				LinearGradientBrush BR = new LinearGradientBrush(this.ClientRectangle,SystemColors.ControlDark,SystemColors.ControlLightLight,45);
				LinearGradientBrush BD = new LinearGradientBrush(this.ClientRectangle,SystemColors.ControlDarkDark,SystemColors.ControlLight,45);
				Pen P = new Pen(BD);
				G.DrawArc(P,0,0,this.Width-1,((float)dblCentreY-1)*2,180,180);
				G.DrawLine(P,0,(float)dblCentreY,0,this.Height);
				G.DrawLine(P,this.Width-2,(float)dblCentreY-2,this.Width-2,this.Height);
				P.Brush = BR;
				G.DrawArc(P,1,1,this.Width-2,((float)dblCentreY-2)*2,180,180);
				G.DrawLine(P,1,(float)dblCentreY,1,this.Height);
				G.DrawLine(P,this.Width-1,(float)dblCentreY-2,this.Width-1,this.Height);
				// Setting Color replaces the gradient brush with a solid colour; only the last
				// assignment before each DrawLine affects what is drawn.
				P.Color = SystemColors.ControlDarkDark;
				P.Color = SystemColors.ControlLight;
				P.Color = SystemColors.ControlLight;
				G.DrawLine(P,1,this.Height-2,this.Width-2,this.Height-2);
				P.Color = SystemColors.ControlLightLight;
				G.DrawLine(P,0,this.Height-1,this.Width,this.Height-1);
				BR.Dispose();
				P.Dispose();
				BD.Dispose();
			}
			// The title is centred horizontally and top-aligned inside TitleTextRectangle, which
			// CalculateTitleTextRectangle sizes to the measured text.
			StringFormat S = new StringFormat();
			SolidBrush Br = new SolidBrush(this.m_TitleTextColor);
			S.Alignment = StringAlignment.Center;
			S.LineAlignment = StringAlignment.Near;
			G.DrawString(this.m_TitleText,this.m_TitleTextFont,Br,this.TitleTextRectangle,S);
			Br.Dispose();
			
			/////Zones
			if(m_Zones.Count > 0)
			{
				// Zones are drawn as bands between the inner and outer arc radii.
				double dblZoneOuterArcRadius = (this.Width * dblOuterArcRadius);
				double dblZoneInnerArcRadius = (this.Width * dblInnerArcRadius);
				PointF pf1 = new PointF(0,0);
				PointF pf2 = new PointF(0,0);
				PointF pf3 = new PointF(0,0);
				PointF pf4 = new PointF(0,0);
				for(int z=0;z<m_Zones.Count;z++)
				{
					GraphicsPath ZonePath = new GraphicsPath();
					// Values are taken from Minimum and scaled by degrees per unit: on 0..100 over
					// 270 degrees a zone from 60 to 100 spans 2.7×60−45 = 117 to 225 degrees.
					double dblStart = m_Zones[z].StartValue-this.m_Min;
					double dblZoneEnd = this.m_Zones[z].EndValue-this.m_Min;
					double dblAngle1 = ((this.m_SweepAngle/(m_Max-m_Min))*dblStart)+dblSweepStart;
					double dblAngle2 = ((this.m_SweepAngle/(m_Max-m_Min))*dblZoneEnd)+dblSweepStart;
					// 57.29577951 is the number of degrees in one radian.
					double dblRadians1 = dblAngle1/57.29577951;
					double dblRadians2 = dblAngle2/57.29577951;
					// pf1 and pf2 are the inner and outer points at the zone's start; pf3 and pf4
					// the outer and inner points at its end.
					pf1.X = (float)(dblCentreX-Math.Cos(dblRadians1)*dblZoneInnerArcRadius);
					pf1.Y = (float)(dblCentreY-Math.Sin(dblRadians1)*dblZoneInnerArcRadius);
					pf2.X = (float)(dblCentreX-Math.Cos(dblRadians1)*dblZoneOuterArcRadius);
					pf2.Y = (float)(dblCentreY-Math.Sin(dblRadians1)*dblZoneOuterArcRadius);
					pf4.X = (float)(dblCentreX-Math.Cos(dblRadians2)*dblZoneInnerArcRadius);
					pf4.Y = (float)(dblCentreY-Math.Sin(dblRadians2)*dblZoneInnerArcRadius);
					pf3.X = (float)(dblCentreX-Math.Cos(dblRadians2)*dblZoneOuterArcRadius);
					pf3.Y = (float)(dblCentreY-Math.Sin(dblRadians2)*dblZoneOuterArcRadius);
					ZonePath.AddLine(pf1,pf2);
					// GDI+ measures arc angles clockwise from the positive X axis, which is this
					// control's angle offset by 180 degrees; subtracting 180 gives the same
					// direction, and the zone's span is the sweep.
					ZonePath.AddArc((float)(dblCentreX-dblZoneOuterArcRadius),(float)(dblCentreY-dblZoneOuterArcRadius),(float)(dblZoneOuterArcRadius*2),(float)(dblZoneOuterArcRadius*2),(float)dblAngle1-180,(float)(dblAngle2-dblAngle1));
					ZonePath.AddLine(pf3,pf4);
					ZonePath.AddArc((float)(dblCentreX-dblZoneInnerArcRadius),(float)(dblCentreY-dblZoneInnerArcRadius),(float)(dblZoneInnerArcRadius*2),(float)(dblZoneInnerArcRadius*2),(float)dblAngle1-180,(float)(dblAngle2-dblAngle1));
					SolidBrush B = new SolidBrush(m_Zones[z].Color);
					G.FillPath(B,ZonePath);
					ZonePath.Dispose();
					B.Dispose();
				}
			}		
			/////Zones

			///draw minor index
			if(this.m_MinorIndexThickness > 0)
			{
				// Degrees between minor ticks: 270/100×5 = 13.5, which gives 21 ticks from -45 to
				// 225 inclusive.
				double dblMinorIndexAtAngle = (this.m_SweepAngle/(this.m_Max-this.m_Min)*this.m_MinorIndexInterval);
				if(m_IndexType == IndexTypes.Line)
				{
					// Line ticks start at the outer arc and run inward by their length: at width
					// 240 from 105.6 pixels to 105.6 − 7.2 = 98.4 for 3 percent.
					double dblMinorOuterRadius = (this.Width * dblOuterArcRadius);
					double dblInnerRadius = dblMinorOuterRadius-(this.Width*dblMinorIndexLength);
					Pen PI = new Pen(this.m_MinorIndexColor,this.m_MinorIndexThickness);
					for(double d=dblSweepStart;d<= dblEnd;d+= dblMinorIndexAtAngle)
					{
						double dblRadians = d/57.29577951;
						double dblXPos1 = dblCentreX-Math.Cos(dblRadians)*dblInnerRadius;
						double dblYPos1 = dblCentreY-Math.Sin(dblRadians)*dblInnerRadius;
						double dblXPos2 = dblCentreX-Math.Cos(dblRadians)*dblMinorOuterRadius;
						double dblYPos2 = dblCentreY-Math.Sin(dblRadians)*dblMinorOuterRadius;
						G.DrawLine(PI,(float)dblXPos1,(float)dblYPos1,(float)dblXPos2,(float)dblYPos2);
					}
					PI.Dispose();
				}
				else if(m_IndexType == IndexTypes.Circles)
				{
					// Dot ticks sit midway between the arcs: (0.44 + 0.35)/2 = 0.395 of width,
					// 94.8 pixels at width 240.
					double dblArcRadius = (this.Width * (dblOuterArcRadius-((dblOuterArcRadius-dblInnerArcRadius)/2)));
					// Integer division: a thickness of 3 gives an offset of 1, so the dot is
					// placed slightly off centre.
					double dblOffset = m_MinorIndexThickness/2;
					SolidBrush SM = new SolidBrush(m_MinorIndexColor);
					for(double d=dblSweepStart;d<= dblEnd;d+= dblMinorIndexAtAngle)
					{
						double dblRadians = d/57.29577951;
						double dblXPos1 = dblCentreX-Math.Cos(dblRadians)*dblArcRadius;
						double dblYPos1 = dblCentreY-Math.Sin(dblRadians)*dblArcRadius;
						G.FillEllipse(SM,(float)dblXPos1-(float)dblOffset,(float)dblYPos1-(float)dblOffset,m_MinorIndexThickness,m_MinorIndexThickness);
					}
					SM.Dispose();
				}
			}

			///draw major index
			if(this.m_MajorIndexThickness > 0)
			{
				// With the defaults the major step is 27 degrees, giving 11 ticks at every 10
				// units.
				double dblMajorIndexAtAngle = (this.m_SweepAngle/(this.m_Max-this.m_Min)*this.m_MajorIndexInterval);
				if(m_IndexType == IndexTypes.Line)
				{
					double dblMajorOuterRadius = (this.Width * dblOuterArcRadius);
					double dblInnerRadius = dblMajorOuterRadius-(this.Width*dblMajorIndexLength);
					Pen PI = new Pen(this.m_MajorIndexColor,this.m_MajorIndexThickness);
					for(double d=dblSweepStart;d<= dblEnd;d+= dblMajorIndexAtAngle)
					{
						double dblRadians = d/57.29577951;
						double dblXPos1 = dblCentreX-Math.Cos(dblRadians)*dblInnerRadius;
						double dblYPos1 = dblCentreY-Math.Sin(dblRadians)*dblInnerRadius;
						double dblXPos2 = dblCentreX-Math.Cos(dblRadians)*dblMajorOuterRadius;
						double dblYPos2 = dblCentreY-Math.Sin(dblRadians)*dblMajorOuterRadius;
						G.DrawLine(PI,(float)dblXPos1,(float)dblYPos1,(float)dblXPos2,(float)dblYPos2);
					}
					PI.Dispose();
				}
				else if(m_IndexType == IndexTypes.Circles)
				{
					double dblArcRadius = (this.Width * (dblOuterArcRadius-((dblOuterArcRadius-dblInnerArcRadius)/2)));
					double dblOffset = m_MajorIndexThickness/2;
					SolidBrush SM = new SolidBrush(m_MajorIndexColor);
					for(double d=dblSweepStart;d<= dblEnd;d+= dblMajorIndexAtAngle)
					{
						double dblRadians = d/57.29577951;
						double dblXPos1 = dblCentreX-Math.Cos(dblRadians)*dblArcRadius;
						double dblYPos1 = dblCentreY-Math.Sin(dblRadians)*dblArcRadius;
						G.FillEllipse(SM,(float)dblXPos1-(float)dblOffset,(float)dblYPos1-(float)dblOffset,m_MajorIndexThickness,m_MajorIndexThickness);
					}
					SM.Dispose();
				}
			}

			///draw major index number
			if(this.m_MajorIndexInterval > 0 && this.m_ShowMajorIndexText)
			{
				// The label increment is range divided by the number of major steps: 270/27 = 10
				// steps, 100/10 = 10, truncated to int, so labels read 0, 10, … 100 starting from
				// the truncated Minimum.
				double dblMajorIndexAtAngle = (this.m_SweepAngle/(this.m_Max-this.m_Min)*this.m_MajorIndexInterval);
				double dblMaxMinDifference = m_Max-m_Min;
				double dblMajorIntervals = this.m_SweepAngle / dblMajorIndexAtAngle;
				int intIndexIncrement = (int)(dblMaxMinDifference / dblMajorIntervals);
				int intIndexValue = (int)m_Min;
				// Labels sit on a circle of MajorIndexTextDiameterPct of width: 70 percent gives a
				// radius of 84 at width 240.
				double dblIndexTextRadius = (this.Width * (MajorIndexTextDiameterPct/(double)100/2));
				SolidBrush Bmit = new SolidBrush(m_MajorIndexTextColor);
				for(double d=dblSweepStart;d<= dblEnd;d+= dblMajorIndexAtAngle)
				{
					// The measured size centres each label on its point on the text circle.
					SizeF SF = G.MeasureString(intIndexValue.ToString(),this.m_MajorIndexTextFont);
					double dblRadians = d/57.29577951;
					double dblXPos1 = dblCentreX-Math.Cos(dblRadians)*dblIndexTextRadius;
					double dblYPos1 = dblCentreY-Math.Sin(dblRadians)*dblIndexTextRadius;
					G.DrawString(intIndexValue.ToString(),this.m_MajorIndexTextFont,Bmit,(float)dblXPos1-(SF.Width / 2),(float)dblYPos1-(SF.Height/2));
					intIndexValue += intIndexIncrement;
				}
				Bmit.Dispose();
			}

			///Index arcs
			if(this.m_OuterArcThickness > 0)
			{
				// GDI+ start is the sweep start plus 180 degrees: -45 becomes 135, and a 270
				// degree clockwise sweep ends at 45, the lower right.
				float fltRadius = (this.Width*(float)dblOuterArcRadius);
				Pen PenOut = new Pen(this.m_OuterArcColor,this.m_OuterArcThickness);
				G.DrawArc(PenOut,(float)(dblCentreX-(fltRadius)),(float)(dblCentreY-(fltRadius)),fltRadius*2,fltRadius*2,(float)dblSweepStart+180,SweepAngle);
				PenOut.Dispose();
			}
			if(this.m_InnerArcThickness > 0)
			{
				float fltRadius = (this.Width*(float)dblInnerArcRadius);
				Pen PenIn = new Pen(this.m_InnerArcColor,this.m_InnerArcThickness);
				G.DrawArc(PenIn,(float)(dblCentreX-fltRadius),(float)(dblCentreY-fltRadius),fltRadius*2,fltRadius*2,(float)dblSweepStart+180,SweepAngle);
				PenIn.Dispose();
			}

			///Hub
			if(this.m_HubDiameterPct > 0)
			{
				// The percentage of width is used as the hub's half-size: 3 percent of 240
				// truncates to 7, drawing a 14 by 14 circle on the centre.
				double dblHubDiameter = m_HubDiameterPct/(double)100;
				int intHub = (int)(this.Width*dblHubDiameter);
				Rectangle RectHub = new Rectangle((int)dblCentreX-intHub,(int)dblCentreY-intHub,intHub*2,intHub*2);
				SolidBrush Hub = new SolidBrush(this.m_HubColor);
				G.FillEllipse(Hub,RectHub);
				Hub.Dispose();
			}

			///Needle
			double dblValueFromMin = m_Value-m_Min;
			// Needle angle is sweep × (value-min)/(max-min) + start. Value 50 on 0..100 over 270°
			// gives 90, straight up. Multiplying in double before the divide puts Maximum exactly at
			// the sweep's end (225 for 270°), as the shading below needs.
			double dblAngle = ((m_SweepAngle*dblValueFromMin)/(m_Max-m_Min))+dblSweepStart;
			// Col2 is the needle colour fully opaque; Col1 is the same colour scaled by the shade
			// factor.
			Color Col1;
			Color Col2;
			// At 90 degrees the factor is 0.45, so a pure red needle's dark half gets red 114.
			double dblShadeFactor = GetShadeFactor(dblAngle);
			Col2 = Color.FromArgb(m_NeedleColor.R,m_NeedleColor.G,m_NeedleColor.B);
			Col1 = Color.FromArgb((int)(m_NeedleColor.R*dblShadeFactor),(int)(m_NeedleColor.G*dblShadeFactor),(int)(m_NeedleColor.B*dblShadeFactor));
			SolidBrush Needle1 = new SolidBrush(Col1);
			SolidBrush Needle2 = new SolidBrush(Col2);
			// Which half is lit swaps as the needle crosses 45 or 225 degrees, so the bright edge
			// follows the needle around the dial.
			if(dblAngle > 45 && dblAngle < 225)
			{
				G.FillPath(Needle2,this.NeedlePath1);
				G.FillPath(Needle1,this.NeedlePath2);
			}
			else
			{
				G.FillPath(Needle1,this.NeedlePath1);
				G.FillPath(Needle2,this.NeedlePath2);
			}
			Needle1.Dispose();
			Needle2.Dispose();
			// Needs Licence to exist already, created by the Load handler or the LicenceKey
			// accessors; when the licence is missing the notice is drawn centred over the whole
			// control.
			if(!Licence.Licensed)
			{
				StringFormat SF = new StringFormat();
				SF.Alignment = StringAlignment.Center;
				SF.LineAlignment = StringAlignment.Center;
				// Font size scales with width by integer division: 240 gives 12 points.
				Font F = new Font("Microsoft Sans Serif",(float)(this.Width/20));
				Brush B;
				// The notice colour contrasts with BackColorBottomRight: dim gray on bright
				// backgrounds, white on dark ones.
				if(this.m_BackColorBottomRight.GetBrightness() > 0.5) B = Brushes.DimGray;
				else B = Brushes.White;
				e.Graphics.DrawString("\nPrinelix Needle Gauge\nwww.gauge-vendor.example\nUNLICENSED",F,B,this.ClientRectangle,SF);
				F.Dispose();
				// The flag is set before the modal box opens because its message loop can dispatch
				// further paints, which would otherwise show the box again.
				if(!this.UnlicensedDialogShown)
				{
					this.UnlicensedDialogShown = true;
					DialogResult DR = MessageBox.Show("This is an unlicensed evaluation version of Prinelix Needle Gauge\n\nTo purchase a license please go to www.gauge-vendor.example","Prinelix Needle Gauge - Unlicensed",MessageBoxButtons.OKCancel);
					// Choosing OK opens the address through the shell with Process.Start.
					if(DR == System.Windows.Forms.DialogResult.OK)
					{
						System.Diagnostics.Process.Start("http://www.gauge-vendor.example");
					}
				}
			}
			CurrentSmoothingMode = G.SmoothingMode;
		}

		/// <summary>
		/// Computes the extra height added below the base height when the sweep passes 180 degrees,
		/// and repaints only when it changed.
		/// </summary>
		private void CalcExtraHeight()
		{
			float OldExtraHeight = ExtraHeight;
			// Integer division: a width of 240 gives 21 × 5 = 105 pixels at most.
			double MaxExtraHeight = this.Width / 11 * 5;

			if(m_SweepAngle > 180)
			{
				double AngleRadians;
				if(m_Shape == Shapes.Rectangular)
				{
					// A rectangular gauge grows by the sine of half the sweep beyond 180: 270
					// degrees gives sin 45° × 105 ≈ 74.2 pixels.
					AngleRadians = (((this.m_SweepAngle-180)/2)/57.29578f);
					ExtraHeight = (float)(Math.Sin(AngleRadians)*MaxExtraHeight);
				}
				else
				{
					// A circular gauge always takes the full 105, sin 90° being 1, so the height
					// nearly equals the width and the ellipse stays close to round.
					AngleRadians = 1.57079630f;
					ExtraHeight = (float)(Math.Sin(AngleRadians)*MaxExtraHeight);
				}
			}
			else
			{
				// Sweeps of 180 degrees or less need only the base height, matching the half-disc
				// background.
				ExtraHeight = 0;
			}
			if(this.ExtraHeight != OldExtraHeight)
			{
				this.Invalidate();
			}
		}

		/// <summary>
		/// The extra height depends on the new width, the height on the extra height, and the title
		/// position on the height, so the steps must run in this order before the repaint and
		/// needle update.
		/// </summary>
		private void NeedleGauge_Resize(object sender, System.EventArgs e)
		{
			if(!this.SweepAngleChanging)
			{
				CalcExtraHeight();
				SetHeight();
				this.CurrentWidth = this.Width;
				CalculateTitleTextRectangle();
				this.Invalidate();
				DrawNeedle();
			}
		}

		/// <summary>
		/// The base height is Width/22*13 in integer steps, 10 × 13 = 130 at width 240, plus the
		/// truncated extra height: 235 for a 270 degree circular gauge.
		/// </summary>
		private void SetHeight()
		{
			// Assigning Height raises Resize, whose handler calls SetHeight again; the flag is
			// still set then, so the nested call does nothing.
			if(!this.ResizingInternally)
			{
				this.ResizingInternally = true;
				this.FixedHeight = this.Width/22*13+(int)ExtraHeight;
				this.Height = this.FixedHeight;
				this.ResizingInternally = false;
			}
		}
		
		/// <summary>
		/// Width and position pass through unchanged, but outside bounds changes have their height
		/// replaced by FixedHeight; only SetHeight's own assignment passes its requested height.
		/// </summary>
		protected override void SetBoundsCore(int x, int y, int width, int height, BoundsSpecified specified)
		{
			if(!this.ResizingInternally)
			{
				base.SetBoundsCore(x, y, width, this.FixedHeight, specified);
			}
			else
			{
				base.SetBoundsCore(x, y, width, height, specified);
			}
		}

		/// <summary>
		/// The Licensing object is created on first access so a key stored by the designer can be
		/// applied before Load runs; DesignMode is refreshed on each access, and setting the key
		/// repaints so the notice is added or removed.
		/// </summary>
		[System.ComponentModel.Category("Content"),System.ComponentModel.Description("Enter the key supplied when control is purchased to enable full functionality"),System.ComponentModel.DefaultValue("")]
		public string LicenceKey
		{
			get
			{
				if(this.Licence == null) Licence = new Licensing(3,"NeedleGauge3",this.DesignMode);
				Licence.DesignMode = this.DesignMode;
				return Licence.LicenceKey;
			}
			set
			{
				if(this.Licence == null) Licence = new Licensing(3,"NeedleGauge3",this.DesignMode);
				Licence.DesignMode = this.DesignMode;
				Licence.LicenceKey = value;
				this.Invalidate();
			}
		}

		/// <summary>
		/// Reads Licence directly, so it requires the Load handler or a LicenceKey access to have
		/// run first.
		/// </summary>
		[System.ComponentModel.Category("Content"),System.ComponentModel.Description("Indicates whether this control is licensed")]
		public bool Licensed
		{
			get
			{
				return Licence.Licensed;
			}
		}

		/// <summary>
		/// Kept in the control's own field and drawn by the paint handler according to
		/// BackgroundImageLayout and Shape; setting null returns to the gradient.
		/// </summary>
		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("The image shown on the control's background")]
		public override Image BackgroundImage
		{
			get
			{
				return this.m_BackgroundImage;
			}
			set
			{
				this.m_BackgroundImage = value;
				this.Invalidate();
			}
		}

		/// <summary>
		/// Picks the corner or side midpoint where BackColorTopLeft sits before fading to
		/// BackColorBottomRight.
		/// </summary>
		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("The side or corner of the control from which background shading starts")]
		public BackShadingOrigins BackShadingOrigin
		{
			get
			{
				return this.m_BackShadingOrigin;
			}
			set
			{
				this.m_BackShadingOrigin = value;
				this.Invalidate();
			}
		}

		/// <summary>
		/// The collection itself cannot be replaced; the designer serializes its contents, and
		/// edits reach the control through ZoneChanged.
		/// </summary>
		[System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content),System.ComponentModel.Description("Collection of Zone objects")]
		public ZoneCollection Zones
		{
			get
			{
				return m_Zones;
			}
		}

		/// <summary>
		/// The title's size depends on its font, so its rectangle is recomputed before the repaint.
		/// </summary>
		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("Font used to display Title Text")]
		public System.Drawing.Font TitleTextFont
		{
			get
			{
				return m_TitleTextFont;
			}
			set
			{
				this.m_TitleTextFont = value;
				CalculateTitleTextRectangle();
				this.Invalidate();
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("Font used to display the Major Index text")]
		public System.Drawing.Font MajorIndexTextFont
		{
			get
			{
				return this.m_MajorIndexTextFont;
			}
			set
			{
				this.m_MajorIndexTextFont = value;
				this.Invalidate();
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("The color of the Major index text")]
		public Color MajorIndexTextColor
		{
			get
			{
				return this.m_MajorIndexTextColor;
			}
			set
			{
				this.m_MajorIndexTextColor = value;
				this.Invalidate();
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("Indicates whether Major Index Text is shown"),System.ComponentModel.DefaultValue(true)]
		public bool ShowMajorIndexText
		{
			get
			{
				return this.m_ShowMajorIndexText;
			}
			set
			{
				this.m_ShowMajorIndexText = value;
				this.Invalidate();
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("Text shown as control title"),System.ComponentModel.DefaultValue("TitleText")]
		public string TitleText
		{
			get
			{
				return m_TitleText;
			}
			// Invalidating the old rectangle before recalculating and the new one afterwards
			// repaints both where the title was and where it now goes.
			set
			{
				m_TitleText = "";
				this.Invalidate(this.TitleTextRectangle);
				m_TitleText = value;
				CalculateTitleTextRectangle();
				this.Invalidate(this.TitleTextRectangle);
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("Style of the control's border"),System.ComponentModel.DefaultValue(BorderStyle.Fixed3D)]
		public BorderStyle BorderStyle
		{
			get
			{
				return m_BorderStyle;
			}
			set
			{
				// Repaints only when the style actually changes.
				if(value != m_BorderStyle)
				{
					m_BorderStyle = value;
					this.Invalidate();
				}
			}
		}

		/// <summary>
		/// Must stay below Maximum, otherwise an exception is thrown and nothing changes; Value and
		/// zone bounds are then pulled into the new range, so Value 10 becomes 20 when Minimum is
		/// raised to 20.
		/// </summary>
		[System.ComponentModel.Category("Behavior"),System.ComponentModel.Description("Minimum to which Value can be set"),System.ComponentModel.DefaultValue(0)]
		public int Minimum
		{
			get
			{
				return (int)this.m_Min;
			}
			set
			{
				if(value < m_Max)
				{
					m_Min = value;
					this.Invalidate();
					DrawNeedle();
					// Assigning Value redraws the needle again and raises ValueChanged.
					if(Value < Minimum) Value = Minimum;
					this.CheckForZoneValuesOutsideRange();
				}
				else
				{
					throw(new System.Exception("Minimum must be less than Maximum"));
				}
			}
		}

		/// <summary>
		/// Must stay above Minimum, otherwise an exception is thrown; Value and zone bounds are
		/// then clamped to the new top.
		/// </summary>
		[System.ComponentModel.Category("Behavior"),System.ComponentModel.Description("Maximum to which Value can be set"),System.ComponentModel.DefaultValue(100)]
		public int Maximum
		{
			get
			{
				return (int)this.m_Max;
			}
			set
			{
				if(value > m_Min)
				{
					m_Max = value;
					this.Invalidate();
					if(Value > Maximum) Value = Maximum;
					this.CheckForZoneValuesOutsideRange();
				}
				else
				{
					throw(new System.Exception("Maximum must be more than Minimum"));
				}
			}
		}


		/// <summary>
		/// The getter truncates the stored float to int.
		/// </summary>
		[System.ComponentModel.Category("Behavior"),System.ComponentModel.Description("Value between Minimum and Maximum where needle is pointing."),System.ComponentModel.DefaultValue(0)]
		public int Value
		{
			get
			{
				return (int)m_Value;
			}
			set
			{
				// Out-of-range values are clamped rather than rejected: on 0..100, 150 becomes 100
				// and -5 becomes 0.
				if(value < m_Min)
				{
					m_Value = m_Min;
				}
				else if(value > m_Max)
				{
					m_Value = m_Max;
				}
				else
				{
					m_Value = value;
				}
				// Only the needle area is repainted, then ValueChanged is raised on every
				// assignment, even when the clamped value is unchanged.
				DrawNeedle();
				if(this.m_ValueChanged != null) this.m_ValueChanged(this,new EventArgs());
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("The style of the needle"),System.ComponentModel.DefaultValue(NeedleStyles.Straight)]
		public NeedleStyles NeedleStyle
		{
			get
			{
				return this.m_NeedleStyle;
			}
			// Straight draws each half as a strip of constant width; any other style draws
			// triangles that taper to the tip.
			set
			{
				this.m_NeedleStyle = value;
				DrawNeedle();
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("The style of the needle")]
		public IndexTypes IndexType
		{
			get
			{
				return this.m_IndexType;
			}
			set
			{
				this.m_IndexType = value;
				this.Invalidate();
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("The shape of the control")]
		public Shapes Shape
		{
			get
			{
				return this.m_Shape;
			}
			set
			{
				this.m_Shape = value;
				this.CalcExtraHeight();
				this.SetHeight();
				this.Invalidate();
			}
		}
		
		[System.ComponentModel.Category("Behavior"),System.ComponentModel.Description("Angle through which needle can move."),System.ComponentModel.DefaultValue(270)]
		public int SweepAngle
		{
			get
			{
				return (int)this.m_SweepAngle;
			}
			set
			{
				// Values below 20 become 20 and above 270 become 270.
				if(value < 20)
				{
					m_SweepAngle = 20;
				}
				else if(value > 270)
				{
					m_SweepAngle = 270;
				}
				else
				{
					m_SweepAngle = value;
				}
				this.CalcExtraHeight();
				// The flag makes the Resize raised by SetHeight skip its own recalculation.
				// ExtraHeight was computed just above; the title placement for the new height,
				// the full repaint and the needle update follow below.
				this.SweepAngleChanging = true;
				this.SetHeight();
				this.SweepAngleChanging = false;
				CalculateTitleTextRectangle();
				this.Invalidate();
				DrawNeedle();
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("Number of units between each Major Index."),System.ComponentModel.DefaultValue(10)]
		public int MajorIndexInterval
		{
			get
			{
				return (int)this.m_MajorIndexInterval;
			}
			set
			{
				// Zero or negative intervals are ignored and the previous interval is kept, which
				// keeps the tick loops stepping forward.
				if(value > 0)
				{
					m_MajorIndexInterval = value;
					this.Invalidate();
				}
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("Number of units between each Minor Index. Set to 0 to not show Minor Index."),System.ComponentModel.DefaultValue(5)]
		public int MinorIndexInterval
		{
			get
			{
				return (int)this.m_MinorIndexInterval;
			}
			set
			{
				// Zero or negative values are ignored here as well; hiding minor ticks is done
				// through MinorIndexThickness 0.
				if(value > 0)
				{
					m_MinorIndexInterval = value;
					this.Invalidate();
				}
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("Thickness of Needle in pixels"),System.ComponentModel.DefaultValue(4)]
		public int NeedleThickness
		{
			get
			{
				return this.m_NeedleThickness;
			}
			set
			{
				// At least 2 so that each half, offset by thickness/2 in integer division, is at
				// least one pixel wide.
				if(value < 2)
				{
					m_NeedleThickness = 2;
				}
				else
				{
					m_NeedleThickness = value;
				}
				DrawNeedle();
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("Thickness of Major Index marks in pixels"),System.ComponentModel.DefaultValue(3)]
		public int MajorIndexThickness
		{
			get
			{
				return this.m_MajorIndexThickness;
			}
			set
			{
				// Negative becomes 0, and a thickness of 0 makes the paint handler skip major
				// ticks.
				if(value >= 0)
				{
					m_MajorIndexThickness = value;
				}
				else
				{
					m_MajorIndexThickness = 0;
				}
				this.Invalidate();
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("Thickness of Minor Index marks in pixels"),System.ComponentModel.DefaultValue(1)]
		public int MinorIndexThickness
		{
			get
			{
				return this.m_MinorIndexThickness;
			}
			set
			{
				// Negative becomes 0, and 0 makes the paint handler skip minor ticks.
				if(value >= 0)
				{
					m_MinorIndexThickness = value;
				}
				else
				{
					m_MinorIndexThickness = 0;
				}
				this.Invalidate();
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("Thickness of outer arc in pixels. Set to 0 to not show index arc."),System.ComponentModel.DefaultValue(1)]
		public int OuterArcThickness
		{
			get
			{
				return this.m_OuterArcThickness;
			}
			set
			{
				// Negative becomes 0, and 0 hides the outer arc.
				if(value >= 0)
				{
					m_OuterArcThickness = value;
				}
				else
				{
					m_OuterArcThickness = 0;
				}
				this.Invalidate();
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("Thickness of inner arc in pixels. Set to 0 to not show index arc."),System.ComponentModel.DefaultValue(0)]
		public int InnerArcThickness
		{
			get
			{
				return this.m_InnerArcThickness;
			}
			set
			{
				// Negative becomes 0; the default of 0 leaves the inner arc hidden.
				if(value >= 0)
				{
					m_InnerArcThickness = value;
				}
				else
				{
					m_InnerArcThickness = 0;
				}
				this.Invalidate();
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("The diameter of the outer arc as a percentage of the control's width"),System.ComponentModel.DefaultValue(88)]
		public int OuterArcDiameterPct
		{
			get
			{
				return this.m_OuterArcDiameterPct;
			}
			set
			{
				// Kept between 1 and 100 percent of width; 100 puts the arc on the control's left
				// and right edges.
				if(value < 1)
				{
					this.m_OuterArcDiameterPct = 1;
				}
				else if(value > 100)
				{
					this.m_OuterArcDiameterPct = 100;
				}
				else
				{
					this.m_OuterArcDiameterPct = value;
				}
				this.Invalidate();
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("The diameter of the inner arc as a percentage of the control's width"),System.ComponentModel.DefaultValue(70)]
		public int InnerArcDiameterPct
		{
			get
			{
				return this.m_InnerArcDiameterPct;
			}
			set
			{
				// Kept between 1 and 100; zones and dot ticks also use this radius, not just the
				// inner arc.
				if(value < 1)
				{
					this.m_InnerArcDiameterPct = 1;
				}
				else if(value > 100)
				{
					this.m_InnerArcDiameterPct = 100;
				}
				else
				{
					this.m_InnerArcDiameterPct = value;
				}
				this.Invalidate();
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("The diameter of the arc of Major Index text as a percentage of the control's width"),System.ComponentModel.DefaultValue(70)]
		public int MajorIndexTextDiameterPct
		{
			get
			{
				return this.m_MajorIndexTextDiameterPct;
			}
			set
			{
				// Kept between 1 and 100 percent of width.
				if(value < 1)
				{
					this.m_MajorIndexTextDiameterPct = 1;
				}
				else if(value > 100)
				{
					this.m_MajorIndexTextDiameterPct = 100;
				}
				else
				{
					this.m_MajorIndexTextDiameterPct = value;
				}
				this.Invalidate();
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("The length of the major index marks as a percentage of the control's width"),System.ComponentModel.DefaultValue(5)]
		public int MajorIndexLengthPct
		{
			get
			{
				return this.m_MajorIndexLengthPct;
			}
			set
			{
				// Kept between 1 and 100; the length is measured inward from the outer arc.
				if(value < 1)
				{
					this.m_MajorIndexLengthPct = 1;
				}
				else if(value > 100)
				{
					this.m_MajorIndexLengthPct = 100;
				}
				else
				{
					this.m_MajorIndexLengthPct = value;
				}
				this.Invalidate();
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("The length of the minor index marks as a percentage of the control's width"),System.ComponentModel.DefaultValue(3)]
		public int MinorIndexLengthPct
		{
			get
			{
				return this.m_MinorIndexLengthPct;
			}
			set
			{
				// Kept between 1 and 100; measured inward from the outer arc.
				if(value < 1)
				{
					this.m_MinorIndexLengthPct = 1;
				}
				else if(value > 100)
				{
					this.m_MinorIndexLengthPct = 100;
				}
				else
				{
					this.m_MinorIndexLengthPct = value;
				}
				this.Invalidate();
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("The diameter of the hub as a percentage of the control's width"),System.ComponentModel.DefaultValue(3)]
		public int HubDiameterPct
		{
			get
			{
				return this.m_HubDiameterPct;
			}
			set
			{
				// Kept between 0 and 50; 0 skips the hub in the paint handler.
				if(value < 0)
				{
					this.m_HubDiameterPct = 0;
				}
				else if(value > 50)
				{
					this.m_HubDiameterPct = 50;
				}
				else
				{
					this.m_HubDiameterPct = value;
				}
				this.Invalidate();
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("The length of the needle as a percentage of the control's width"),System.ComponentModel.DefaultValue(44)]
		public int NeedleLengthPct
		{
			get
			{
				return this.m_NeedleLengthPct;
			}
			set
			{
				// Kept between 1 and 50; at 50 the tip reaches the control's edge, 120 pixels from
				// the centre at width 240.
				if(value < 1)
				{
					this.m_NeedleLengthPct = 1;
				}
				else if(value > 50)
				{
					this.m_NeedleLengthPct = 50;
				}
				else
				{
					this.m_NeedleLengthPct = value;
				}
				DrawNeedle();
			}
		}
		
		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("The vertical location of the TitleText as a percentage of the control's height"),System.ComponentModel.DefaultValue(30)]
		public int TitleTextVerticalLocationPct
		{
			get
			{
				return this.m_TitleTextVerticalLocationPct;
			}
			set
			{
				// Kept between 0 and 100 percent of the height, then the title rectangle is moved.
				if(value < 0)
				{
					this.m_TitleTextVerticalLocationPct = 0;
				}
				else if(value > 100)
				{
					this.m_TitleTextVerticalLocationPct = 100;
				}
				else
				{
					this.m_TitleTextVerticalLocationPct = value;
				}
				CalculateTitleTextRectangle();
				this.Invalidate();
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("Color of needle")]
		public Color NeedleColor
		{
			get
			{
				return m_NeedleColor;
			}
			set
			{
				// Colour is applied at paint time, so only the needle area needs repainting.
				m_NeedleColor = value;
				DrawNeedle();
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("Color of major index")]
		public Color MajorIndexColor
		{
			get
			{
				return m_MajorIndexColor;
			}
			set
			{
				m_MajorIndexColor = value;
				this.Invalidate();
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("Color of minor index")]
		public Color MinorIndexColor
		{
			get
			{
				return m_MinorIndexColor;
			}
			set
			{
				m_MinorIndexColor = value;
				this.Invalidate();
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("Color of background shading from top left")]
		public Color BackColorTopLeft
		{
			get
			{
				return m_BackColorTopLeft;
			}
			// Despite the name, this is the gradient's centre colour, placed wherever
			// BackShadingOrigin puts it.
			set
			{
				m_BackColorTopLeft = value;
				this.Invalidate();
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("Color of background shading from bottom right")]
		public Color BackColorBottomRight
		{
			get
			{
				return m_BackColorBottomRight;
			}
			// The gradient's edge colour; the notice colour is also chosen from its brightness.
			set
			{
				m_BackColorBottomRight = value;
				this.Invalidate();
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("Color of Title Text")]
		public Color TitleTextColor
		{
			get
			{
				return m_TitleTextColor;
			}
			set
			{
				m_TitleTextColor = value;
				this.Invalidate();
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("Color of outer arc")]
		public Color OuterArcColor
		{
			get
			{
				return m_OuterArcColor;
			}
			set
			{
				m_OuterArcColor = value;
				this.Invalidate();
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("Color of inner arc")]
		public Color InnerArcColor
		{
			get
			{
				return m_InnerArcColor;
			}
			set
			{
				m_InnerArcColor = value;
				this.Invalidate();
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("Color of hub")]
		public Color HubColor
		{
			get
			{
				return m_HubColor;
			}
			set
			{
				m_HubColor = value;
				this.Invalidate();
			}
		}

		[System.ComponentModel.Category("Appearance"),System.ComponentModel.Description("Setting to true enhances drawing quality but may affect performance"),System.ComponentModel.DefaultValue(true)]
		public bool AntiAliasing
		{
			get
			{
				return this.m_AntiAliasing;
			}
			set
			{
				// Read at the start of each paint to choose high-quality or default smoothing.
				this.m_AntiAliasing = value;
				this.Invalidate();
			}
		}

		/// <summary>
		/// Returns the brightness factor for the needle's dark half from its angle, so the shading
		/// changes as the needle turns.
		/// </summary>
		private double GetShadeFactor(double angle)
		{
			// From 0.9 at 45 degrees down to 0 at 135, 0.45 when straight up.
			if(angle >= 45 && angle <= 135) return (135- angle)/100;
			else if (angle > 135 && angle <= 225) return (100-(225-angle))/100*0.9;
			else if (angle < 45) return (100-(45-angle))/100*0.9;
			// Reached only above 225 degrees, past the end of the widest sweep.
			return (360-angle)/100;
		}

		/// <summary>
		/// Zone edits may push values outside the range, so they are clamped before the repaint.
		/// </summary>
		private void OnZoneChanged(object sender, System.EventArgs e)
		{
			this.CheckForZoneValuesOutsideRange();
			this.Invalidate();
		}

		private void DrawNeedle()
		{
			// The old area is invalidated before the paths are recalculated; after recalculating,
			// only the new position would be repainted and the old needle would stay on screen.
			using(Region R = new Region(ExpandedNeedlePath)) this.Invalidate(R);
			CalculateNeedlePaths();
			CalculateExpandedNeedlePath();
			using(Region R = new Region(NeedlePath1)) this.Invalidate(R);
			using(Region R = new Region(NeedlePath2)) this.Invalidate(R);
		}

		/// <summary>
		/// Rebuilds both needle halves from Value, range, sweep, length and thickness; the paint
		/// handler fills them as they are.
		/// </summary>
		private void CalculateNeedlePaths()
		{
			NeedlePath1.Reset();
			NeedlePath2.Reset();
			double dblValueFromMin = m_Value-m_Min;
			double dblSweepStart = (180-m_SweepAngle)/2;
			double dblCentreX = this.Width/2;
			double dblCentreY = this.Width/2;
			double dblNeedleLength = m_NeedleLengthPct/(double)100;
			// Same angle formula as the paint handler, so the cached paths match the angle used
			// for shading.
			double dblAngle = ((m_SweepAngle*dblValueFromMin)/(m_Max-m_Min))+dblSweepStart;
			double dblNeedleLengthX = (this.Width * dblNeedleLength);
			double dblNeedleRadians = dblAngle/57.29577951;
			// The tip lies at the needle length from the centre along the needle angle.
			double dblXPos = dblCentreX-Math.Cos(dblNeedleRadians)*dblNeedleLengthX;
			double dblYPos = dblCentreY-Math.Sin(dblNeedleRadians)*dblNeedleLengthX;
			// Ninety degrees less than the needle angle is perpendicular to it; the side points
			// are offset by half the thickness, integer-divided, so 4 and 5 both give 2 pixels.
			double dblNeedleStartRadians = (dblAngle-90)/57.29577951;
			double dblNeedleStartX1 = dblCentreX-Math.Cos(dblNeedleStartRadians)*(m_NeedleThickness/2);
			double dblNeedleStartY1 = dblCentreY-Math.Sin(dblNeedleStartRadians)*(m_NeedleThickness/2);
			double dblNeedleStartX2 = dblCentreX+Math.Cos(dblNeedleStartRadians)*(m_NeedleThickness/2);
			double dblNeedleStartY2 = dblCentreY+Math.Sin(dblNeedleStartRadians)*(m_NeedleThickness/2);
			double dblNeedleEndX1 = dblXPos-Math.Cos(dblNeedleStartRadians)*(m_NeedleThickness/2);
			double dblNeedleEndY1 = dblYPos-Math.Sin(dblNeedleStartRadians)*(m_NeedleThickness/2);
			double dblNeedleEndX2 = dblXPos+Math.Cos(dblNeedleStartRadians)*(m_NeedleThickness/2);
			double dblNeedleEndY2 = dblYPos+Math.Sin(dblNeedleStartRadians)*(m_NeedleThickness/2);
			// Each half is a strip from its side of the base along the needle, closed back through
			// the tip and the centre.
			if(m_NeedleStyle == NeedleStyles.Straight)
			{
				NeedlePath1.AddLine((float)dblNeedleStartX1,(float)dblNeedleStartY1,(float)dblNeedleEndX1,(float)dblNeedleEndY1);
				NeedlePath1.AddLine((float)dblNeedleEndX1,(float)dblNeedleEndY1,(float)dblXPos,(float)dblYPos);
				NeedlePath1.AddLine((float)dblXPos,(float)dblYPos,(float)dblCentreX,(float)dblCentreY);
				NeedlePath1.AddLine((float)dblCentreX,(float)dblCentreY,(float)dblNeedleStartX1,(float)dblNeedleStartY1);
				NeedlePath2.AddLine((float)dblNeedleStartX2,(float)dblNeedleStartY2,(float)dblNeedleEndX2,(float)dblNeedleEndY2);
				NeedlePath2.AddLine((float)dblNeedleEndX2,(float)dblNeedleEndY2,(float)dblXPos,(float)dblYPos);
				NeedlePath2.AddLine((float)dblXPos,(float)dblYPos,(float)dblCentreX,(float)dblCentreY);
				NeedlePath2.AddLine((float)dblCentreX,(float)dblCentreY,(float)dblNeedleStartX2,(float)dblNeedleStartY2);
			}
			else
			{
				// Each half is a triangle from its base corner to the tip and back to the centre,
				// so the needle narrows to a point.
				NeedlePath1.AddLine((float)dblNeedleStartX1,(float)dblNeedleStartY1,(float)dblXPos,(float)dblYPos);
				NeedlePath1.AddLine((float)dblXPos,(float)dblYPos,(float)dblCentreX,(float)dblCentreY);
				NeedlePath1.AddLine((float)dblCentreX,(float)dblCentreY,(float)dblNeedleStartX1,(float)dblNeedleStartY1);
				NeedlePath2.AddLine((float)dblNeedleStartX2,(float)dblNeedleStartY2,(float)dblXPos,(float)dblYPos);
				NeedlePath2.AddLine((float)dblXPos,(float)dblYPos,(float)dblCentreX,(float)dblCentreY);
				NeedlePath2.AddLine((float)dblCentreX,(float)dblCentreY,(float)dblNeedleStartX2,(float)dblNeedleStartY2);
			}
		}

		/// <summary>
		/// Builds one quadrilateral enclosing the needle with a margin: 2 pixels past the tip, 3
		/// pixels behind the centre and 3 pixels wider on each side.
		/// </summary>
		private void CalculateExpandedNeedlePath()
		{
			ExpandedNeedlePath.Reset();
			double dblValueFromMin = m_Value-m_Min;
			double dblSweepStart = (180-m_SweepAngle)/2;
			double dblCentreX = this.Width/2;
			double dblCentreY = this.Width/2;
			double dblNeedleLength = m_NeedleLengthPct/(double)100;
			double dblAngle = ((m_SweepAngle*dblValueFromMin)/(m_Max-m_Min))+dblSweepStart;
			double dblNeedleLengthX = ((this.Width * dblNeedleLength)+2);
			double dblNeedleRadians = dblAngle/57.29577951;
			double dblXPos = dblCentreX-Math.Cos(dblNeedleRadians)*dblNeedleLengthX;
			double dblYPos = dblCentreY-Math.Sin(dblNeedleRadians)*dblNeedleLengthX;
			double dblNeedleStartRadians = (dblAngle-90)/57.29577951;
			// Adding the cosine and sine moves the base opposite the tip's direction, 3 pixels
			// behind the hub.
			dblCentreX = dblCentreX + Math.Cos(dblNeedleRadians)*3;
			dblCentreY = dblCentreY + Math.Sin(dblNeedleRadians)*3;
			double dblNeedleStartX1 = dblCentreX+Math.Cos(dblNeedleStartRadians)*((m_NeedleThickness/2)+3);
			double dblNeedleStartY1 = dblCentreY+Math.Sin(dblNeedleStartRadians)*((m_NeedleThickness/2)+3);
			double dblNeedleStartX2 = dblCentreX-Math.Cos(dblNeedleStartRadians)*((m_NeedleThickness/2)+3);
			double dblNeedleStartY2 = dblCentreY-Math.Sin(dblNeedleStartRadians)*((m_NeedleThickness/2)+3);
			double dblNeedleEndX1 = dblXPos-Math.Cos(dblNeedleStartRadians)*((m_NeedleThickness/2)+3);
			double dblNeedleEndY1 = dblYPos-Math.Sin(dblNeedleStartRadians)*((m_NeedleThickness/2)+3);
			double dblNeedleEndX2 = dblXPos+Math.Cos(dblNeedleStartRadians)*((m_NeedleThickness/2)+3);
			double dblNeedleEndY2 = dblYPos+Math.Sin(dblNeedleStartRadians)*((m_NeedleThickness/2)+3);
			// A single outline through both base corners and both tip corners forms the
			// invalidation area.
			ExpandedNeedlePath.AddLine((float)dblNeedleStartX2,(float)dblNeedleStartY2,(float)dblNeedleEndX1,(float)dblNeedleEndY1);
			ExpandedNeedlePath.AddLine((float)dblNeedleEndX1,(float)dblNeedleEndY1,(float)dblNeedleEndX2,(float)dblNeedleEndY2);
			ExpandedNeedlePath.AddLine((float)dblNeedleEndX2,(float)dblNeedleEndY2,(float)dblNeedleStartX1,(float)dblNeedleStartY1);
			ExpandedNeedlePath.AddLine((float)dblNeedleStartX1,(float)dblNeedleStartY1,(float)dblNeedleStartX2,(float)dblNeedleStartY2);
		}

		private void CheckForZoneValuesOutsideRange()
		{
			// Clamps each zone's start and end into the current range, truncating to int.
			foreach(Zone Z in m_Zones)
			{
				if(Z.StartValue < m_Min) Z.StartValue = (int)m_Min;
				if(Z.StartValue > m_Max) Z.StartValue = (int)m_Max;
				if(Z.EndValue < m_Min) Z.EndValue = (int)m_Min;
				if(Z.EndValue > m_Max) Z.EndValue = (int)m_Max;
			}
		}
		#endregion

		private void NeedleGauge_Load(object sender, System.EventArgs e)
		{
			// Ensures the Licensing object exists before the first paint reads it.
			if(Licence == null) Licence = new Licensing(3,"NeedleGauge3",this.DesignMode);
			Licence.DesignMode = this.DesignMode;
		}

		/// <summary>
		/// Sizes the title's rectangle to the measured text, centred horizontally at the chosen
		/// fraction of the height, then grows it by one pixel on every side.
		/// </summary>
		private void CalculateTitleTextRectangle()
		{
			Graphics G = this.CreateGraphics();
			SizeF SF = G.MeasureString(this.m_TitleText,this.m_TitleTextFont);
			// A title of 80×15 pixels on a 240×235 control at 30 percent gives X = 80 and Y = 70;
			// Inflate then makes the rectangle 79, 69, 82 by 17.
			this.TitleTextRectangle.X = (int)((this.Width/2)-(SF.Width/2));
			this.TitleTextRectangle.Y = (int)((this.Height)*(this.m_TitleTextVerticalLocationPct/(float)100));
			this.TitleTextRectangle.Width = (int)SF.Width;
			this.TitleTextRectangle.Height = (int)SF.Height;
			this.TitleTextRectangle.Inflate(1,1);
			G.Dispose();
		}
	}
}
