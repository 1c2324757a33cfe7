/*
 * Lays out the child parts of a circular gauge: the labels ring, the scale ring, five threshold
 * arcs, a label and a needle. UpdateMember stores angles, ring radii, threshold values, visibility
 * flags and references to the child structs. UpdateElementLayouts then turns these into radii and
 * start/sweep angles, writing each child struct inside a BeginTransaction/EndTransaction pair. It
 * does this only on its first run, and it ends by rotating the needle. Every percent-to-angle
 * conversion goes through CalculateAngleFromPercent, which honours reverseScaleDirection.
 * UpdateNeedleView keeps the needle view's Scale proportional to this view's width.
 */
using System;
using HMI.Core;
using HMI.Utils;

namespace HMI.Views
{
	internal class CircularGaugePartView: GaugePartView
	{
		/// <summary>
		/// Derived value, recomputed from rotationAngle and sweepAngle whenever either of them
		/// changes.
		/// </summary>
		protected double startAngle;
		protected double sweepAngle;
		protected double rotationAngle;
		protected bool reverseScaleDirection;
		/// <summary>
		/// Set at the end of the first UpdateElementLayouts so that later calls return at once;
		/// nothing in this class resets it.
		/// </summary>
		private bool areChildrenInitialized = false;
		protected RingPosition labelRingPosition;
		protected RingPosition scaleRingPosition;
		/// <summary>
		/// Ring widths are percentages of the gauge radius, where 100 is the rim.
		/// </summary>
		protected float labelRingRadiusPercent;
		protected float labelOffset;
		protected float scaleRingRadiusPercent;
		protected double thresholdValueLoLo;
		protected double thresholdValueLo;
		protected double thresholdValueHi;
		protected double thresholdValueHiHi;
		/// <summary>
		/// Derived in UpdateElementLayouts from the label and scale ring percentages.
		/// </summary>
		protected float innerRingRadiusPercent;
		protected float outerRingRadiusPercent;
		protected float imageScale;
		protected bool showThreshold;
		protected bool showThresholdLoLo;
		protected bool showThresholdLo;
		protected bool showThresholdNormal;
		protected bool showThresholdHi;
		protected bool showThresholdHiHi;
		protected bool showNeedle;
		protected CoreStruct coreThresholdLoLo;
		protected CoreStruct coreThresholdLo;
		protected CoreStruct coreThresholdNormal;
		protected CoreStruct coreThresholdHi;
		protected CoreStruct coreThresholdHiHi;
		protected CoreStruct coreNeedle;
		protected CoreStruct coreLabel;

		/// <summary>
		/// Child view path taken from NeedleViewPath and resolved into coreNeedleView on demand.
		/// </summary>
		private string coreNeedlePath;
		protected DisplayObjectView coreNeedleView;
		
		//-------------------------------------------------------------------------------
		public CircularGaugePartView(CoreStruct coreStruct, DisplayObjectView theParentView = null): base(coreStruct, theParentView)
		{
		}

		//-------------------------------------------------------------------------------
		protected override void CreateChildViews()
		{
			base.CreateChildViews();
			UpdateNeedleView();
		}
		
		//-------------------------------------------------------------------------------
		private void UpdateNeedleView()
		{
			// The lookup happens only while no view is cached, so a path that is unset or not
			// found is retried on the next call.
			if (coreNeedleView == null)
			{
				coreNeedleView = FindChildViewByPath(coreNeedlePath);
			}

			if (coreNeedleView != null)
			{
				// The needle is scaled to a fraction of this view's width: imageScale 0.5, width
				// 200 and needle width 50 give scale 2.
				float scale = imageScale * width / coreNeedleView.width;

				coreNeedleView.coreStruct.BeginTransaction();
				coreNeedleView.coreStruct.SetMemberFloatValue("Scale", scale);
				coreNeedleView.coreStruct.EndTransaction();
			}
		}

		//-------------------------------------------------------------------------------
		public override void UpdateMember(CoreObject member)
		{
			base.UpdateMember(member);

			try {
				// Each case casts the member with as, so a member of the wrong type throws, the
				// throw is caught below, and the field keeps its old value.
				switch (member.Name)
				{
				case "RotationAngle":
					rotationAngle = (member as CoreValue).ValueAsDouble();
					// The start angle depends on both rotation and sweep, so either change
					// recomputes it using the other's current value.
					startAngle = Util.CalculateStartAngleFromSweepAndRotation(rotationAngle, sweepAngle);
					break;

				case "SweepAngle":
					sweepAngle = (member as CoreValue).ValueAsFloat();
					startAngle = Util.CalculateStartAngleFromSweepAndRotation(rotationAngle, sweepAngle);
					break;

				case "ReverseScaleDirection":
					reverseScaleDirection = (member as CoreValue).ValueAsBool();
					break;
				case "LabelRingPosition":
					labelRingPosition = Enums.ParseRingPosition((member as CoreValue).ValueAsString(false));
					break;
				case "ScaleRingPosition":
					scaleRingPosition = Enums.ParseRingPosition((member as CoreValue).ValueAsString(false));
					break;
				case "LabelRingRadiusPercent":
					labelRingRadiusPercent = (member as CoreValue).ValueAsFloat();
					break;
				case "LabelOffset":
					labelOffset = (member as CoreValue).ValueAsFloat();
					break;
				case "ScaleRingRadiusPercent":
					scaleRingRadiusPercent = (member as CoreValue).ValueAsFloat();
					break;
				case "ThresholdValueLoLo":
					thresholdValueLoLo = (member as CoreValue).ValueAsFloat();
					break;
				case "ThresholdValueLo":
					thresholdValueLo = (member as CoreValue).ValueAsFloat();
					break;
				case "ThresholdValueHi":
					thresholdValueHi = (member as CoreValue).ValueAsFloat();
					break;
				case "ThresholdValueHiHi":
					thresholdValueHiHi = (member as CoreValue).ValueAsFloat();
					break;
				case "ShowNeedle":
					showNeedle = (member as CoreValue).ValueAsBool();
					break;
				case "ShowThreshold":
					showThreshold = (member as CoreValue).ValueAsBool();
					break;
				case "ShowThresholdLoLo":
					showThresholdLoLo = (member as CoreValue).ValueAsBool();
					break;
				case "ShowThresholdLo":
					showThresholdLo = (member as CoreValue).ValueAsBool();
					break;
				case "ShowThresholdNormal":
					showThresholdNormal = (member as CoreValue).ValueAsBool();
					break;
				case "ShowThresholdHi":
					showThresholdHi = (member as CoreValue).ValueAsBool();
					break;
				case "ShowThresholdHiHi":
					showThresholdHiHi = (member as CoreValue).ValueAsBool();
					break;
				case "ThresholdLoLoPath":
					coreThresholdLoLo = (member as CoreObjectRef).ReferencedObject as CoreStruct;
					break;
				case "ThresholdLoPath":
					coreThresholdLo = (member as CoreObjectRef).ReferencedObject as CoreStruct;
					break;
				case "ThresholdNormalPath":
					coreThresholdNormal = (member as CoreObjectRef).ReferencedObject as CoreStruct;
					break;
				case "ThresholdHiPath":
					coreThresholdHi = (member as CoreObjectRef).ReferencedObject as CoreStruct;
					break;
				case "ThresholdHiHiPath":
					coreThresholdHiHi = (member as CoreObjectRef).ReferencedObject as CoreStruct;
					break;
				case "LabelPath":
					coreLabel = (member as CoreObjectRef).ReferencedObject as CoreStruct;
					break;
				case "NeedlePath":
					coreNeedle = (member as CoreObjectRef).ReferencedObject as CoreStruct;
					break;
				case "NeedleViewPath":
					// A new path, or a new ImageScale below, refreshes the needle's scale straight
					// away.
					coreNeedlePath = (member as CoreValue).ValueAsString(false);
					UpdateNeedleView();
					break;
				case "ImageScale":
					imageScale = (member as CoreValue).ValueAsFloat();
					UpdateNeedleView();
					break;
				// Scale is matched on purpose so that nothing beyond the base handling happens.
				case "Scale":
					break;
				}
			} catch(Exception) {
				Trace.Debug("Error in UpdateMember() for CircularGaugePartView");
			}
		}

		protected override void UpdateElementLayouts()
		{
			// The layout is applied only once; later member changes do not reposition the
			// children.
			if (areChildrenInitialized)
				return;

			#region Calculate InnerRingRadiusPercent and OuterRingRadiusPercent
			// The ring at the rim takes its width from 100. Labels Outer with label 10 and scale
			// 15 give outer 90 and inner 75; labels Inner gives outer 85 and inner 75.
			if (labelRingPosition == RingPosition.Outer)
			{
				outerRingRadiusPercent = 100 - labelRingRadiusPercent;
			}
			else
			{
				outerRingRadiusPercent = 100 - scaleRingRadiusPercent;
			}

			innerRingRadiusPercent = 100 - (scaleRingRadiusPercent + labelRingRadiusPercent);
			#endregion

			#region Update Labels Ring
			// The offset's sign encodes direction: it points outward for an outer label ring and
			// inward otherwise, whatever sign was configured.
			labelOffset = Math.Abs(labelOffset);
			float labelOffsetToUse = (labelRingPosition == RingPosition.Outer) ? labelOffset : -labelOffset;
			float radiusToUse = outerRingRadiusPercent;

			coreLabels.BeginTransaction();
			coreLabels.SetMemberFloatValue("LabelOffset", labelOffsetToUse);
			coreLabels.SetMemberFloatValue("Radius", radiusToUse);
			coreLabels.EndTransaction();
			#endregion

			#region Update Scale Ring
			// An inner scale spans inner to outer (75 to 90 in the first example above); otherwise
			// the scale spans outer to the rim (85 to 100 in the second).
			float scaleInnerRadius = scaleRingPosition == RingPosition.Inner ? innerRingRadiusPercent : outerRingRadiusPercent;
			float scaleOuterRadius = scaleRingPosition == RingPosition.Inner ? outerRingRadiusPercent : 100;

			coreScale.BeginTransaction();
			coreScale.SetMemberFloatValue("InnerRadius", scaleInnerRadius);
			coreScale.SetMemberFloatValue("OuterRadius", scaleOuterRadius);
			coreScale.EndTransaction();
			#endregion

			#region Update Threshold Path
			// The defaults give Normal the whole 0 to 100 range. Order matters: LoLo runs before
			// Lo so Lo starts where LoLo ends, HiHi runs before Hi so Hi ends where HiHi starts,
			// and Normal runs last to span from Lo's end to Hi's start. With values mapping to 10,
			// 25, 75 and 90, the bands are 0-10, 10-25, 25-75, 75-90 and 90-100.
			if(showThreshold)
			{
				double thresholdLoLoIniPercent = 0;
				double thresholdLoLoEndPercent = 0;
				double thresholdLoStartPercent = 0;
				double thresholdLoEndPercent = 0;
				double thresholdNormalIniPercent = 0;
				double thresholdNormalEndPercent = 100;
				double thresholdHiIniPercent = 100;
				double thresholdHiEndPercent = 100;
				double thresholdHiHiIniPercent = 100;
				double thresholdHiHiEndPercent = 100;

					double outStartAngle = 0;
					double outSweepAngle = 0;

				if(showThresholdLoLo)
				{
					thresholdLoLoIniPercent = 0;
					thresholdLoLoEndPercent = CalculatePercentFromValue(thresholdValueLoLo);
					thresholdLoStartPercent = thresholdLoLoEndPercent;
					// Setting Lo's end here lets Normal start at LoLo's end when Lo is hidden.
					thresholdLoEndPercent = thresholdLoLoEndPercent;
					GetAnglesFromPercents(thresholdLoLoIniPercent, thresholdLoLoEndPercent, out outStartAngle, out outSweepAngle);

					coreThresholdLoLo.BeginTransaction();
					coreThresholdLoLo.SetMemberFloatValue("StartAngle", (float)outStartAngle);
					coreThresholdLoLo.SetMemberFloatValue("SweepAngle", (float)outSweepAngle);
					coreThresholdLoLo.EndTransaction();
				}
				if(showThresholdLo)
				{
					thresholdLoStartPercent = thresholdLoLoEndPercent;
					thresholdLoEndPercent = CalculatePercentFromValue(thresholdValueLo);
					thresholdNormalIniPercent = thresholdLoEndPercent;
					GetAnglesFromPercents(thresholdLoStartPercent, thresholdLoEndPercent, out outStartAngle, out outSweepAngle);

					coreThresholdLo.BeginTransaction();
					coreThresholdLo.SetMemberFloatValue("StartAngle", (float)outStartAngle);
					coreThresholdLo.SetMemberFloatValue("SweepAngle", (float)outSweepAngle);
					coreThresholdLo.EndTransaction();
				}
				if(showThresholdHiHi)
				{
					thresholdHiHiEndPercent = 100;
					thresholdHiHiIniPercent = CalculatePercentFromValue(thresholdValueHiHi);
					thresholdHiIniPercent = thresholdHiHiIniPercent;
					// Hi's start and end are both moved here, so Normal ends at HiHi's start when
					// Hi is hidden.
					thresholdHiEndPercent = thresholdHiHiIniPercent;
					GetAnglesFromPercents(thresholdHiHiIniPercent, thresholdHiHiEndPercent, out outStartAngle, out outSweepAngle);

					coreThresholdHiHi.BeginTransaction();
					coreThresholdHiHi.SetMemberFloatValue("StartAngle", (float)outStartAngle);
					coreThresholdHiHi.SetMemberFloatValue("SweepAngle", (float)outSweepAngle);
					coreThresholdHiHi.EndTransaction();
				}
				if(showThresholdHi)
				{
					thresholdHiEndPercent = thresholdHiHiIniPercent;
					thresholdHiIniPercent = CalculatePercentFromValue(thresholdValueHi);
					thresholdNormalEndPercent = thresholdHiIniPercent;
					GetAnglesFromPercents(thresholdHiIniPercent, thresholdHiEndPercent, out outStartAngle, out outSweepAngle);

					coreThresholdHi.BeginTransaction();
					coreThresholdHi.SetMemberFloatValue("StartAngle", (float)outStartAngle);
					coreThresholdHi.SetMemberFloatValue("SweepAngle", (float)outSweepAngle);
					coreThresholdHi.EndTransaction();
				}
				if(showThresholdNormal)
				{
					thresholdNormalIniPercent = thresholdLoEndPercent;
					thresholdNormalEndPercent = thresholdHiIniPercent;
					GetAnglesFromPercents(thresholdNormalIniPercent, thresholdNormalEndPercent, out outStartAngle, out outSweepAngle);

					coreThresholdNormal.BeginTransaction();
					coreThresholdNormal.SetMemberFloatValue("StartAngle", (float)outStartAngle);
					coreThresholdNormal.SetMemberFloatValue("SweepAngle", (float)outSweepAngle);
					coreThresholdNormal.EndTransaction();
				}
			}
			#endregion

			#region Update Label
			if (coreLabel != null)
			{
				// OffsetPercent's sign picks the side and its magnitude is a fraction of half the
				// smaller side: 50 on a 200 by 100 view gives 25 pixels.
				float labelRadius = coreLabel.GetMemberValue("OffsetPercent").ValueAsFloat() / 100;
				CircularGaugeLabelPosition anchor = (labelRadius < 0) ? CircularGaugeLabelPosition.Inside : CircularGaugeLabelPosition.Outside;
				labelRadius = Math.Abs(labelRadius);
				float labelRadiusAbs = labelRadius * Math.Min(width, height) / 2;

				float finalAngle = (float) ((startAngle + sweepAngle) % 360);
				// Halves the gap from the final angle back to the start angle. Start 135 and sweep
				// 270 give final 45, a gap of 90, and so delta 90; the Inside anchor adds 180,
				// giving 270.
				float deltaAngle = (float) (startAngle - (startAngle - finalAngle + 360) % 360 / 2);
				float angle = (anchor == CircularGaugeLabelPosition.Outside) ? deltaAngle : (deltaAngle + 180) % 360;

				// sine and cosine for positive angles
				float rads = Util.DegreesToRadians(angle);
				float cos = (float) Math.Cos(rads);
				float deltaX = cos * labelRadiusAbs;
				float sin = (float) Math.Sin(rads);
				float deltaY = sin * labelRadiusAbs;

				// The offset is turned into a percentage of the view size rounded to one decimal,
				// so 25 pixels in a width of 200 gives 12.5.
				float positionX = (float) Math.Round(deltaX / width * 1000) / 10;
				float positionY = (float) Math.Round(deltaY / height * 1000) / 10;

				CoreStruct layout = GetLayout(coreLabel);

				layout.BeginTransaction();
				// The positions are written relative to the centre and middle, for example
				// C+12.5%; the "+" is added only for values that are not negative.
				string positionXText = (positionX < 0 ? "C" : "C+") + Util.FormatNumberInvariant(positionX, 1, false) + "%";
				string positionYText = (positionY < 0 ? "M" : "M+") + Util.FormatNumberInvariant(positionY, 1, false) + "%";
				layout.SetMemberStringValue("X", positionXText);
				layout.SetMemberStringValue("Y", positionYText);
				layout.EndTransaction();
			}
			#endregion

			// The flag is set before the needle moves, so any re-entry into this method returns at
			// once.
			areChildrenInitialized = true;

			// Places the needle at the Variable's value, or at mid-scale without one, once the
			// layout is done.
			UpdateNeedle(variable != null ? CalculatePercentFromValue(variable.ValueAsDouble()) : 50);
		}

		/// <summary>
		/// Rotates the needle struct to the angle for the given percent, and does nothing when no
		/// NeedlePath has been set.
		/// </summary>
		protected virtual void UpdateNeedle(double percent)
		{
			if (coreNeedle == null)
				return;

			double needleRelativeAngle = CalculateAngleFromPercent(percent);
			coreNeedle.BeginTransaction();
			coreNeedle.SetMemberFloatValue("Rotation", (float)needleRelativeAngle);
			coreNeedle.EndTransaction();
		}

		/// <summary>
		/// Method getting the angle given a percent according to the 
		/// configuration(startAngle, sweepAngle, reverseScaleDirection)
		/// </summary>
		/// <param name="iniPercent"></param>
		/// <param name="endPercent"></param>
		/// <param name="theStartAngle"></param>
		/// <param name="theSweepAngle"></param>
		private void GetAnglesFromPercents(double iniPercent, double endPercent, out double theStartAngle, out double theSweepAngle)
		{
			// In reverse mode the two ends swap roles so the arc still runs in the positive
			// direction. With start 135 and sweep 270, the band 0-10 gives start 135 and sweep 27
			// normally, and start 18 and sweep 27 reversed.
			if(!reverseScaleDirection)
			{
				theStartAngle = CalculateAngleFromPercent(iniPercent);
				// Adding 360 before the modulo keeps the sweep in 0 to 359 across the wrap: an end
				// of 18 and a start of 350 give 28.
				theSweepAngle = (CalculateAngleFromPercent(endPercent) - theStartAngle + 360 ) % 360;
			}
			else
			{
				theStartAngle = CalculateAngleFromPercent(endPercent);
				theSweepAngle = (CalculateAngleFromPercent(iniPercent) - theStartAngle + 360 ) % 360;
			}
		}

		/// <summary>
		/// Method calculating an angle given a percent according to the 
		/// configuration (startAngle, sweepAngle, reverseScaleDirection)
		/// </summary>
		/// <param name="percent"></param>
		/// <returns></returns>
		private double CalculateAngleFromPercent(double percent)
		{
			// The percent is mapped linearly onto the sweep: 50 percent of 270 is 135, which from
			// start 135 gives 270, or 135 in reverse mode.
			double relativeAngleFromPercent = (sweepAngle * percent) / 100;
			double angleFromPercent = 0;

			if(!reverseScaleDirection)
			{
				angleFromPercent = (startAngle + relativeAngleFromPercent) % 360;
			}
			else
			{
				angleFromPercent = (startAngle + sweepAngle - relativeAngleFromPercent) % 360;
			}
			return angleFromPercent;
		}


		public override void Dispose()
		{
			// The threshold struct references are dropped before the base class disposes.
			coreThresholdLoLo = null;
			coreThresholdLo = null;
			coreThresholdNormal = null;
			coreThresholdHi = null;
			coreThresholdHiHi = null;

			base.Dispose();
		}
	}
}
