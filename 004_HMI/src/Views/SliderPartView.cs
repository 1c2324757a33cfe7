/*
 * Extends the bar graph into a draggable slider. UpdateMember adds snap, realtime, callout, inset,
 * track and thumb settings, and Initialize adds default thumb and callout members. UpdateThumb
 * turns a position within the inset into a percent, then into a snapped value, optionally writes
 * that value to the Variable, and redraws the marker and bar from it. InitializeChildren reads the
 * inset rectangle that UpdateThumb divides by, and places the track in line with the marker and
 * bar.
 */
using System;
using HMI.Core;
using HMI.Utils;
using System.Drawing;
using HMI.Layouts;
using HMI.Gestures;

namespace HMI.Views
	{
	class SliderPartView : BarGraphPartView
		{
		protected double snapInterval;
		protected bool realtimeUpdate;
		protected double currentValue;
		protected float calloutOffset;
		private float thumbScale;

		protected CoreStruct coreCallout;
		protected DisplayObjectView calloutView;
		protected float calloutPadding;
		protected DisplayObjectView thumbView;
		private string thumbViewPath;

		protected CoreStruct coreInset;
		protected CoreStruct coreTrack;
		protected RectangleF insetRect;

		public SliderPartView(CoreStruct coreStruct, DisplayObjectView theParentView = null)
			: base(coreStruct, theParentView)
			{
			}

		public override void UpdateMember(CoreObject member)
		{
			// The base handles the shared members first. A ThumbImageScale or ThumbViewPath change
			// rescales the thumb at once, but rescaling waits until the path is known.
			base.UpdateMember(member);

			try
			{
				switch (member.Name)
				{
					case "SnapInterval":
						snapInterval = ((CoreValue)member).ValueAsDouble();
						break;
					case "RealtimeUpdate":
						realtimeUpdate = ((CoreValue)member).ValueAsBool();
						break;
					case "CalloutOffset":
						calloutOffset = ((CoreValue)member).ValueAsFloat();
						break;
					case "CalloutPath":
						coreCallout = (CoreStruct)((CoreObjectRef)member).ReferencedObject;
						break;
					case "InsetPath":
						coreInset = (CoreStruct)((CoreObjectRef)member).ReferencedObject;
						break;
					case "TrackPath":
						coreTrack = (CoreStruct)((CoreObjectRef)member).ReferencedObject;
						break;
					case "ThumbImageScale":
						thumbScale = ((CoreValue)member).ValueAsFloat();
						UpdateThumbScale();
						break;
					case "ThumbViewPath":
						thumbViewPath = ((CoreValue)member).ValueAsString(false);
						UpdateThumbScale();
						break;
					case "CalloutPadding":
						calloutPadding = ((CoreValue)member).ValueAsFloat();
						break;
					}
				}
			catch (Exception)
			{
				Trace.Debug("Error in UpdateMember() for SliderPartView");
			}
		}

		protected override void Initialize()
			{
			base.Initialize();

			coreStruct.AddMember(new CoreValueString("ThumbViewPath", "Foreground.Inset.Marker", null));
			coreStruct.AddMember(new CoreValueFloat("ThumbImageScale", 50, null));
			coreStruct.AddMember(new CoreValueFloat("CalloutPadding", 10, null));
			}

		protected override void CreateChildViews()
		{
			base.CreateChildViews();

			UpdateThumbScale();
		}

		private void UpdateThumbScale()
			{
			if (thumbViewPath == null)
				return;

			// Once found, the thumb view is kept, so a later ThumbViewPath does not replace it.
			if (thumbView == null)
				thumbView = FindChildViewByPath(thumbViewPath);

			if (thumbView != null)
				{
				thumbView.coreStruct.AddMember(new CoreValueFloat("Scale", 1.0f, null));

				// Get smallest bar dimension
				float smallestBarDimension;
				// Both branches test width > height, so the result is the smaller side whatever
				// the orientation.
				if (orientation == Orientation.Horizontal && width > height || orientation == Orientation.Vertical && width > height)
					smallestBarDimension = height;
				else
					smallestBarDimension = width;

				// Get thumb image dimension (in direction of orientation)
				float thumbDimension =  (orientation == Orientation.Horizontal) ? thumbView.height : thumbView.width;

				// ThumbImageScale is a percent of the bar: 50, smallest bar side 40 and thumb size
				// 80 give a scale of 0.25.
				float newScale = (thumbScale * smallestBarDimension) / thumbDimension / 100;

				thumbView.coreStruct.BeginTransaction();
				thumbView.coreStruct.SetMemberFloatValue("Scale", newScale);
				thumbView.coreStruct.EndTransaction();
			}
		}

		protected override void InitializeChildren()
			{
			base.InitializeChildren();

			if (coreInset != null)
				insetRect = new RectangleF(coreInset.GetMemberValue("X").ValueAsFloat(),
														coreInset.GetMemberValue("Y").ValueAsFloat(),
														coreInset.GetMemberValue("Width").ValueAsFloat(),
														coreInset.GetMemberValue("Height").ValueAsFloat());

			UpdateTrack();
			}

		public override void AddChildView(DisplayObjectView newChildView, int childIndex)
			{
			// The callout is held apart and not passed to the base, so it does not become a
			// regular child.
			if (newChildView.coreStruct.Name == "Callout")
				calloutView = newChildView;
			else
				base.AddChildView(newChildView, childIndex);
			}

		protected void UpdateThumb(PointF pos)
			{
			double percent;
			// The position is read against the inset size: X 50 in an inset 200 wide gives 25%.
			if (orientation == Orientation.Horizontal)
				percent = (pos.X / insetRect.Width);
			else
				percent = (pos.Y / insetRect.Height);

			percent *= 100.0;

			if (percent < 0.0)
				percent = 0.0;
			else if (percent > 100)
				percent = 100.0;

			double relativePercent;
			// This is the same inversion as UpdateMarker, so that drag direction and display
			// agree.
			if (orientation == Orientation.Horizontal && reverseScaleDirection || 
				orientation == Orientation.Vertical && !reverseScaleDirection)
				relativePercent = 100.0 - percent;
			else
				relativePercent = percent;

			currentValue = CalculateValueFromPercent(relativePercent / 100.0);

			// Without realtime update, the new value is kept only in currentValue.
			if (realtimeUpdate)
				variable.SetDoubleValue(currentValue);

			// The percent is recomputed from the snapped value, so the bar jumps between snap
			// points: a drag to 37% with snap 5 shows 35%.
			relativePercent = CalculatePercentFromValue(currentValue);
			Trace.Debug("percent = " + relativePercent);
			UpdateMarker(relativePercent);
			UpdateBar(relativePercent);
			}

		protected void UpdateTrack()
			{
			// UpdateTrack centres the track on the marker. With thumb height 40, track height 10
			// and marker Y 5, Top gives "T+20". With inset height 100, marker Y 60 and marker
			// height 40, Bottom gives "B-15".
			if (coreTrack == null || coreBar == null || coreInset == null)
				return;

			CoreStruct layout = GetLayout(coreTrack);
			if (layout == null)
				return;

			layout.BeginTransaction();

			switch (orientation)
				{
				case Orientation.Horizontal:
					CoreValue th = coreTrack.GetMemberValue("Height");
					CoreValue mh = coreMarker.GetMemberValue("Height");
					CoreValue my = coreMarker.GetMemberValue("Y");
					CoreValue ih = coreInset.GetMemberValue("Height");

					if (mh == null || th == null || my == null || ih == null)
						break;

					double trackHeight = th.ValueAsDouble() / 2.0;
					double thumbHeight = mh.ValueAsDouble() / 2.0;

					switch (barVertAlignment)
						{
						case VertAlign.Top:
							float markerY = my.ValueAsFloat();
							double amount = thumbHeight - trackHeight + markerY;
							layout.SetMemberStringValue("Y", "T+" + amount);
							break;
						case VertAlign.Middle:
							layout.SetMemberStringValue("Y", "M");
							break;
						case VertAlign.Bottom:
							float trackY = ih.ValueAsFloat() - my.ValueAsFloat() - mh.ValueAsFloat();
							amount = thumbHeight - trackHeight + trackY;
							layout.SetMemberStringValue("Y", "B-" + amount);
							break;
						}

					break;
				case Orientation.Vertical:
					CoreValue tw = coreTrack.GetMemberValue("Width");
					CoreValue cw = coreMarker.GetMemberValue("Width");
					CoreValue cx = coreMarker.GetMemberValue("X");
					CoreValue iw = coreInset.GetMemberValue("Width");

					if (cw == null || tw == null || cx == null || iw == null)
						break;

					trackHeight = tw.ValueAsDouble() / 2.0;
					thumbHeight = cw.ValueAsDouble() / 2.0;
					switch (barHorizAlignment)
						{
						case HorizAlign.Left:
							float markerX = cx.ValueAsFloat();
							double amount = thumbHeight - trackHeight + markerX;
							layout.SetMemberStringValue("X", "L+" + amount);
							break;
						case HorizAlign.Center:
							layout.SetMemberStringValue("X", "C");
							break;
						case HorizAlign.Right:
							float trackX = iw.ValueAsFloat() - cx.ValueAsFloat() - cw.ValueAsFloat();
							amount = thumbHeight - trackHeight + trackX;
							layout.SetMemberStringValue("X", "R-" + amount);
							break;
						}

					break;
			}

			layout.EndTransaction();
			}

		/// <summary>
		/// Percent here is a fraction 0..1, snapped and then clamped to the range. Min 0 and max
		/// 100 at 0.37 give 37; snap 5 rounds 7.4 to 7, giving 35. A snap interval of zero or less
		/// disables snapping. Max 98 with snap 5 at the end gives 98, not 100.
		/// </summary>
		protected double CalculateValueFromPercent (double percent)
			{
			double n;
			double delta = (maxValue - minValue);
			// The range is spread across the fraction before snapping: Min 10, Max 30 at 0.5 gives
			// 20.
			n = minValue + (delta * percent);

			// Adjust for snap
			if (snapInterval > 0.0)
				{
				double snappedVal = Math.Round(n / snapInterval);
				n = snappedVal * snapInterval;
				}

			// Limit to range
			if (n < minValue)
				n = minValue;
			else if (n > maxValue)
				n = maxValue;

			return n;
			}
		}
	}
