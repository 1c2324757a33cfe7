/*
 * Drives a bar-graph view whose bar, scale, labels and marker are child structures named by path
 * members. UpdateMember stores each incoming setting, and the settings that change geometry set
 * BarLayoutIsDirty. LayoutChildren then calls UpdateElementLayouts, which writes size and
 * alignment strings into the layouts of those parts before the base layout runs. OnValueChanged
 * turns the Variable's value into a percent from 0 to 100. It passes that percent to UpdateMarker,
 * which moves the marker with a relative layout string, and to UpdateBar, which clips the bar view
 * to its filled part. InitializeChildren calls OnValueChanged once so the bar matches the value
 * from the start.
 */
using System;
using HMI.Core;
using System.Drawing;
using HMI.Utils;
using HMI.Layouts;

namespace HMI.Views
	{
	class BarGraphPartView : GroupView
		{
		protected Orientation orientation;
		protected double maxValue;
		protected double minValue;
		protected CoreValue variable;
		
		/// <summary>
		/// UpdateMember divides the incoming percent by 100 and BuildSizeString multiplies it back,
		/// so 25 is stored as 0.25 and written as "25%".
		/// </summary>
		protected float barSizePercent;			// 0.1 = 10%
		protected float scaleSizePercent;		// 0.1 = 10%
		protected float labelsSizePercent;		// 0.1 = 10%

		/// <summary>
		/// Each part has a horizontal alignment, used when the orientation is Vertical, and a
		/// vertical alignment, used when it is Horizontal. A Position member fills only the one
		/// that matches the orientation at the moment it arrives.
		/// </summary>
		protected HorizAlign barHorizAlignment;
		protected VertAlign barVertAlignment;
		protected HorizAlign scaleHorizAlignment;
		protected VertAlign scaleVertAlignment;
		protected HorizAlign labelsHorizAlignment;
		protected VertAlign labelsVertAlignment;

		protected bool reverseScaleDirection;
		/// <summary>
		/// Only one of these applies: drawBarFromHoriz when Horizontal, drawBarFromVert when
		/// Vertical.
		/// </summary>
		protected HorizAlign drawBarFromHoriz;
		protected VertAlign drawBarFromVert;

		protected bool showLabels;
		protected bool showScale;
		protected bool showBar;
		protected bool showMarker;
		protected bool isClipMode;

		/// <summary>
		/// Any change to size, range, alignment, direction, clip mode or part paths sets this.
		/// UpdateElementLayouts does nothing while it is false.
		/// </summary>
		protected bool BarLayoutIsDirty { get; set; }

		protected CoreStruct coreScale;
		protected CoreStruct coreLabels;
		protected CoreStruct coreMarker;
		protected CoreStruct coreBar;
		/// <summary>
		/// UpdateBar looks this view up by path once and reuses it on later calls.
		/// </summary>
		protected DisplayObjectView coreBarView;

		public BarGraphPartView (CoreStruct coreStruct, DisplayObjectView theParentView = null)
			: base(coreStruct, theParentView)
			{
			}

		protected override void Initialize()
			{
			base.Initialize();
			}

		protected override void PostInitialize()
			{
			base.PostInitialize();
			}

		/// <summary>
		/// Each member is matched by name and cast to the type its case expects. A failing cast or
		/// parse is caught and logged, and fields already set stay as they were.
		/// </summary>
		public override void UpdateMember(CoreObject member)
			{
			base.UpdateMember(member);

			try
			{
				switch (member.Name)
					{
					case "Orientation":
						orientation = Enums.ParseOrientation(((CoreValue)member).ValueAsString(false));
						break;
					case "Max":
						maxValue = ((CoreValue)member).ValueAsDouble();
						BarLayoutIsDirty = true;
						break;
					case "Min":
						minValue = ((CoreValue)member).ValueAsDouble();
						BarLayoutIsDirty = true;
						break;
					case "Variable":
						// An unresolved @Var: reference holds no number and counts as no Variable.
						variable = ((CoreValue)member).ValueAsString().Contains("@Var:") ? null : (CoreValue)member;
						break;
					case "BarSizePercent":
						barSizePercent = ((CoreValue)member).ValueAsFloat() / 100.0f;
						BarLayoutIsDirty = true;
						break;
					case "ScaleSizePercent":
						scaleSizePercent = ((CoreValue)member).ValueAsFloat() / 100.0f;
						BarLayoutIsDirty = true;
						break;
					case "LabelsSizePercent":
						labelsSizePercent = ((CoreValue)member).ValueAsFloat() / 100.0f;
						BarLayoutIsDirty = true;
						break;
					
					case "BarPosition":
						// Orientation must already be set here: a Vertical bar stores a horizontal
						// position and a Horizontal bar a vertical one, so a later Orientation
						// change leaves this value in the other field.
						if (orientation == Orientation.Vertical)
							barHorizAlignment = Enums.ParseHorizAlign(((CoreValue)member).ValueAsString(false));
						else
							barVertAlignment = Enums.ParseVertAlign(((CoreValue)member).ValueAsString(false));
						BarLayoutIsDirty = true;
						break;
					case "ScalePosition":
						if (orientation == Orientation.Vertical)
							scaleHorizAlignment = Enums.ParseHorizAlign(((CoreValue)member).ValueAsString(false));
						else
							scaleVertAlignment = Enums.ParseVertAlign(((CoreValue)member).ValueAsString(false));
						BarLayoutIsDirty = true;
						break;
					case "LabelsPosition":
						if (orientation == Orientation.Vertical)
							labelsHorizAlignment = Enums.ParseHorizAlign(((CoreValue)member).ValueAsString(false));
						else
							labelsVertAlignment = Enums.ParseVertAlign(((CoreValue)member).ValueAsString(false));
						BarLayoutIsDirty = true;
						break;

					case "DrawBarFrom":
						// This is the reverse of the Position cases: a Horizontal bar grows along
						// X, so it takes a horizontal start side.
						if (orientation == Orientation.Horizontal)
							drawBarFromHoriz = Enums.ParseHorizAlign(((CoreValue)member).ValueAsString(false));
						else
							drawBarFromVert = Enums.ParseVertAlign(((CoreValue)member).ValueAsString(false));
						BarLayoutIsDirty = true;
						break;

					case "ReverseScaleDirection":
						reverseScaleDirection = ((CoreValue)member).ValueAsBool();
						BarLayoutIsDirty = true;
						break;

					case "ShowLabels":
						showLabels = ((CoreValue)member).ValueAsBool();
						break;
					case "ShowScale":
						showScale = ((CoreValue)member).ValueAsBool();
						break;
					case "ShowBar":
						showBar = ((CoreValue)member).ValueAsBool();
						break;
					case "ShowMarker":
						showMarker = ((CoreValue)member).ValueAsBool();
						break;
					case "ClipMode":
						isClipMode = ((CoreValue)member).ValueAsBool();
						BarLayoutIsDirty = true;
						break;

					case "ScalePath":
						coreScale = (CoreStruct)((CoreObjectRef)member).ReferencedObject;
						BarLayoutIsDirty = true;
						break;
					case "LabelsPath":
						coreLabels = (CoreStruct)((CoreObjectRef)member).ReferencedObject;
						BarLayoutIsDirty = true;
						break;
					case "MarkerPath":
						coreMarker = (CoreStruct)((CoreObjectRef)member).ReferencedObject;
						BarLayoutIsDirty = true;
						break;
					case "BarPath":
						coreBar = (CoreStruct)((CoreObjectRef)member).ReferencedObject;
						BarLayoutIsDirty = true;
						break;
					case "Scale":
						Trace.Debug("Scale changed");
						break;
					}
				}
			catch (Exception)
				{
				Trace.Debug("Error in UpdateMember() for BarGraphPartView");
				}
			}

		public override void LayoutChildren()
			{
			// The part layouts are written first so that the base layout pass uses the new sizes
			// and alignments.
			UpdateElementLayouts();
			base.LayoutChildren();
			}

		public void OnValueChanged (object sender, EventArgs e)
			{
			// Without a Variable the bar stands at Min.
			double percent = CalculatePercentFromValue(variable != null ? variable.ValueAsDouble() : minValue);
			
			UpdateMarker(percent);
			UpdateBar(percent);
			}

		/// <summary>
		/// The value's place within Min and Max, clamped to them, as 0 to 100; 0 when Max equals
		/// Min.
		/// </summary>
		protected double CalculatePercentFromValue (double v)
			{
			if (v < minValue)
				v = minValue;
			if (v > maxValue)
				v = maxValue;

			// With Min 0 and Max 200, a value of 50 gives 25, and 250 is clamped to 200 and gives
			// 100.
			double percent = maxValue == minValue ? 0 : (v - minValue) / (maxValue - minValue) * 100;

			return percent;
			}

		protected void UpdateMarker (double percent)
			{
			Trace.Debug("*** UpdateMarker");
			if (coreMarker == null)
				return;

			// The offset is measured from the centre: 75 gives +25. When Horizontal and not
			// reversed this yields "C+25%". When Vertical and not reversed the sign flips, so 75
			// yields "M-25%".
			double relativePercent = percent - 50.0;

			if (orientation == Orientation.Horizontal && reverseScaleDirection || 
				orientation == Orientation.Vertical && !reverseScaleDirection)
				relativePercent = -relativePercent;

			CoreStruct layout = GetLayout(coreMarker);

			layout.BeginTransaction();

			if (orientation == Orientation.Horizontal)
				{
				// A negative number already carries its own minus sign, so only a positive or zero
				// offset needs the "+".
				string xString = (relativePercent < 0.0 ? "C" : "C+") + relativePercent + "%";
				layout.SetMemberStringValue("X", xString);
				Trace.Debug("=== " + xString);
				}
				
			else
			{
				string yString = (relativePercent < 0.0 ? "M" : "M+") + relativePercent + "%";
				layout.SetMemberStringValue("Y", yString);
				Trace.Debug("=== " + yString);
			}
			layout.EndTransaction();
			}

		protected virtual void UpdateBar (double percent)
			{
			Trace.Debug("*** UpdateBar");
			
			if (coreBar == null)
				return;

			if (coreBarView == null)
			{
				// The bar is looked up under Foreground first and then directly under Inset. If
				// neither exists, nothing is clipped, and the lookup is tried again on the next
				// call.
				coreBarView = FindChildViewByPath("Foreground.Inset.Bar");

				if (coreBarView == null)
					coreBarView = FindChildViewByPath("Inset.Bar");

				if (coreBarView == null)
					return;
			}
				
			// RectangleF is a struct, so this is a copy; the edits below take effect only when the
			// result is assigned to ClipRect at the end.
			RectangleF rect = coreBarView.drawRect;

			if (orientation == Orientation.Horizontal)
				{
				switch (drawBarFromHoriz)
					{
					case HorizAlign.Left:
						if (reverseScaleDirection)
							percent = 100 - percent;
						// With width 200 and percent 30, the bar covers 60 from the left edge.
						// Reversed, 30 becomes 70 and covers 140.
						rect.Width = (float)((rect.Width * percent) / 100);
						break;

					case HorizAlign.Center:
						{
						// With width 200, percent 80 becomes +30, so the bar runs 60 right of the
						// middle. Percent 20 becomes -30, so X is Left+40 and the width is 60,
						// ending at the middle.
						percent -= 50;
						if (reverseScaleDirection)
							percent = -percent;
						float middle = (rect.Left + rect.Right) / 2;
						if (percent > 0)
							{
							rect.X = middle;
							rect.Width = (float)((rect.Width * percent) / 100);
							}
						else
							{
							rect.X = rect.Left + (float)((rect.Width * (percent + 50.0)) / 100);
							rect.Width = (float)((rect.Width * -percent) / 100);
							}
						break;
						}

					case HorizAlign.Right:
						// Unlike Left, the percent is inverted when not reversed: 30 becomes 70,
						// so on width 200 the bar starts at Right-140 with width 140.
						if (!reverseScaleDirection)
							percent = 100 - percent;
						float x = rect.Right - (float)((rect.Width * percent) / 100);
						rect.X = x;
						rect.Width = (float)((rect.Width * percent) / 100);
						break;
					}
				}
			else
			{
				switch (drawBarFromVert)
				{
					case VertAlign.Top:
						// Top inverts when not reversed: on height 100, percent 30 fills 70 from
						// the top.
						if (!reverseScaleDirection)
							percent = 100 - percent;
						rect.Height = (float)((rect.Height * percent) / 100);
						break;

					case VertAlign.Middle:
					{
						// Vertical centre fill mirrors the horizontal case, except that the sign
						// flips when not reversed: on height 100, percent 80 gives -30, so Y is
						// Top+20 and the height 30 ends at the middle.
						percent -= 50;
						if (!reverseScaleDirection)
							percent = -percent;
						float middle = (rect.Top + rect.Bottom) / 2;
						if (percent > 0)
						{
							rect.Y = middle;
							rect.Height = (float)((rect.Height * percent) / 100);
						}
						else
						{
							rect.Y = rect.Top + (float)((rect.Height * (percent + 50.0)) / 100);
							rect.Height = (float)((rect.Height * -percent) / 100);
						}
						break;
					}

					case VertAlign.Bottom:
						// Bottom inverts only when reversed: on height 100, percent 40 gives Y at
						// Bottom-40 with height 40.
						if (reverseScaleDirection)
							percent = 100 - percent;
						float y = rect.Bottom - (float)((rect.Height * percent) / 100);
						rect.Y = y;
						rect.Height = (float)((rect.Height * percent) / 100);
						break;
				}
			}
			coreBarView.ClipRect = rect;
			}

		protected void UpdateElementLayouts ()
			{
			// Each size string sets the thickness across the bar's direction. A Horizontal graph
			// writes Height and Y for each part; a Vertical graph writes Width and X.
			if (!BarLayoutIsDirty)
				return;

			// Build relative sizes strings
			string barString = BuildSizeString(barSizePercent);
			string labelsString = BuildSizeString(labelsSizePercent);
			string scaleString = BuildSizeString(scaleSizePercent);

			if (orientation == Orientation.Horizontal)
				{
				// Position labels, bar, and scale
				if (coreBar != null)
					{
					CoreStruct layout = GetLayout(coreBar);
					layout.BeginTransaction();
					layout.SetMemberStringValue("Height", barString);
					// The letter is the first character of the enum name, used as the layout
					// anchor.
					string alignment = VertAlignToLayoutChar(barVertAlignment);
					layout.SetMemberStringValue("Y", alignment);
					layout.EndTransaction();
					}

				if (coreMarker != null && coreBar != null)
					{
					CoreStruct markerLayout = GetLayout(coreMarker);
					double markerHeight = 0.0;
					double barHeight = 0.0;
					CoreValue mv = coreMarker.GetMemberValue("Height");
					CoreValue bv = coreBar.GetMemberValue("Height");
					if (mv != null)
						markerHeight = mv.ValueAsDouble();
					if (bv != null)
						barHeight = bv.ValueAsDouble();
					// The marker is pushed outward by a quarter of its excess size over the bar, or
					// inward when it is smaller. A missing Height counts as 0. Marker 40 and bar 20
					// give 5, so "T-5" or "B+5"; marker 20 and bar 40 give "T+5" or "B-5"; Middle
					// stays "M".
					double heightDiff = (markerHeight - barHeight) / 4;
					string alignment = VertAlignToLayoutChar(barVertAlignment);
					switch (barVertAlignment)
						{
						case VertAlign.Top:
							alignment += (heightDiff > 0 ? "-" : "+") + Math.Abs(heightDiff);
							break;
						case VertAlign.Bottom:
							alignment += (heightDiff < 0 ? "-" : "+") + Math.Abs(heightDiff);
							break;
						}
					markerLayout.SetMemberStringValue("Y", alignment);
					}

				if (coreLabels != null)
					{
					CoreStruct layout = GetLayout(coreLabels);
					layout.BeginTransaction();
					layout.SetMemberStringValue("Height", labelsString);
					string alignment = VertAlignToLayoutChar(labelsVertAlignment);
					layout.SetMemberStringValue("Y", alignment);
					layout.EndTransaction();
					}

				if (coreScale != null)
					{
					CoreStruct layout = GetLayout(coreScale);
					layout.BeginTransaction();
					layout.SetMemberStringValue("Height", scaleString);
					string alignment = VertAlignToLayoutChar(scaleVertAlignment);
					layout.SetMemberStringValue("Y", alignment);
					layout.EndTransaction();
					}
				}
			else
				{
				// Position labels, bar, and scale
				if (coreBar != null)
					{
					CoreStruct layout = GetLayout(coreBar);
					layout.BeginTransaction();
					layout.SetMemberStringValue("Width", barString);
					string alignment = HorizAlignToLayoutChar(barHorizAlignment);
					layout.SetMemberStringValue("X", alignment);
					layout.EndTransaction();
					}

				if (coreMarker != null && coreBar != null)
					{
					CoreStruct markerLayout = GetLayout(coreMarker);
					double markerWidth = 0.0;
					double barWidth = 0.0;
					CoreValue mv = coreMarker.GetMemberValue("Width");
					CoreValue bv = coreBar.GetMemberValue("Width");
					if (mv != null)
						markerWidth = mv.ValueAsDouble();
					if (bv != null)
						barWidth = bv.ValueAsDouble();
					// The same quarter-of-the-difference rule as for Height: marker width 40 and
					// bar width 20 give 5, so "L-5" or "R+5", and Center stays "C".
					double widthDiff = (markerWidth - barWidth) / 4;
					string alignment = HorizAlignToLayoutChar(barHorizAlignment);
					switch (barHorizAlignment)
						{
						case HorizAlign.Left:
							alignment += (widthDiff > 0 ? "-" : "+") + Math.Abs(widthDiff);
							break;
						case HorizAlign.Right:
							alignment += (widthDiff < 0 ? "-" : "+") + Math.Abs(widthDiff);
							break;
						}
					markerLayout.SetMemberStringValue("X", alignment);
					}

				if (coreLabels != null)
					{
					CoreStruct layout = GetLayout(coreLabels);
					layout.BeginTransaction();
					layout.SetMemberStringValue("Width", labelsString);
					string alignment = HorizAlignToLayoutChar(labelsHorizAlignment);
					layout.SetMemberStringValue("X", alignment);
					layout.EndTransaction();
					}

				if (coreScale != null)
					{
					CoreStruct layout = GetLayout(coreScale);
					layout.BeginTransaction();
					layout.SetMemberStringValue("Width", scaleString);
					string alignment = HorizAlignToLayoutChar(scaleHorizAlignment);
					layout.SetMemberStringValue("X", alignment);
					layout.EndTransaction();
					}
				}
			}

		protected string BuildSizeString(float percent)
			{
			// A fraction of 0.25 gives "25%". Zero gives "0%".
			return (percent * 100).ToString() + "%";
			}

		protected string VertAlignToLayoutChar (VertAlign vertAlign)
			{
			// VertAlign.Bottom, for example, gives "B".
			return vertAlign.ToString().Substring(0, 1);
			}

		protected string HorizAlignToLayoutChar (HorizAlign horizAlign)
			{
			return horizAlign.ToString().Substring(0, 1);
			}

		protected override void InitializeChildren()
			{
			base.InitializeChildren();

			// This runs after the base has set up the children, so the marker and bar views can be
			// placed. With no Variable, the Min value is used.
			OnValueChanged(variable, null);
			}
		}
	}
