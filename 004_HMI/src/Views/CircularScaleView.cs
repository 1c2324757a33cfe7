/*
 * Draws a circular scale of radial tick marks, with major ticks spanning the band between an inner
 * and an outer radius and minor ticks placed inside that band. UpdateMember receives settings by
 * member name into the public fields, and a rotation or sweep change recomputes the start and end
 * angles used for drawing. Tick paints are created only when a stroke width or colour arrives, and
 * Draw skips any tick set whose paint has no colour. Each tick pass saves the graphics state on
 * savedStates, moves the origin to the view centre and restores the state afterwards, and Dispose
 * releases both paints.
 */
using System;
using System.Drawing;

using HMI.DataBind;
using HMI.Core;
using HMI.Utils;
using HMI.Layouts;

namespace HMI.Views
{
	class CircularScaleView : PaintedObjectView
	{
		public int majorTickDivisions = 1;
		public int minorTickDivisions = 1;
		
		/// <summary>
		/// Radii are percentages of half the view width, so 80 on a 200-pixel-wide view gives a
		/// radius of 80 pixels.
		/// </summary>
		public float innerRadiusPercent = 0;
		public float outerRadiusPercent = 0;
		public float startAngle = 90.0f;
		public float endAngle = 360;
		public float rotationAngle = 90.0f;
		public float sweepAngle = 270;
		/// <summary>
		/// The radian fields are what the drawing code reads, and CalculateBaseAngles keeps them in
		/// step with the degree fields.
		/// </summary>
		public float startAngleRadians = Util.DegreesToRadians(90.0f);
		public float endAngleRadians = Util.DegreesToRadians(360);
		
		
		public float majorTickThickness = 1.0f;
		public Paint majorTickPaint = null;
		public CircularVertAlign minorTickVertAlign = CircularVertAlign.Inner;
		public float minorTickThickness = 1.0f;
		public float minorTickLengthPercent = 1.0f;
		public Paint minorTickPaint = null;
		
		
		public CircularScaleView(CoreStruct coreStruct, DisplayObjectView theParentView = null):
		base(coreStruct, theParentView)
		{
			
		}
		
		public override void UpdateMember (CoreObject member)
		{
			base.UpdateMember (member);
			
			// A member of the wrong type fails its cast here, is traced and then ignored, leaving
			// the fields as they were.
			try
			{
				switch(member.Name)
				{
					case "RotationAngle":
						rotationAngle = ((CoreValue)member).ValueAsFloat();
						CalculateBaseAngles();
						break;
					case "SweepAngle":
						sweepAngle = ((CoreValue)member).ValueAsFloat();
					CalculateBaseAngles();
						break;
					case "InnerRadius":
						innerRadiusPercent = ((CoreValue)member).ValueAsFloat();	
						break;
					case "OuterRadius":
						outerRadiusPercent = ((CoreValue)member).ValueAsFloat();
						break;
					case "MajorTickDivisions":
						majorTickDivisions = ((CoreValue)member).ValueAsInt();
						break;
					case "MajorTickStrokeWidth":
						majorTickThickness = ((CoreValue)member).ValueAsFloat();
						AllocateMajorTickPaint();
						AllocateMajorTickPaint();
						NeedsRedraw = true;
						break;
					case "MajorTickStrokeColor":
						// A reference value is first resolved to the value it points at, and only
						// a colour result is applied to the paint.
						CoreValue color = CoreValueRef.DereferenceValue(member as CoreValue);	
						if(color is CoreValueColor)
						{
							AllocateMajorTickPaint();	
							majorTickPaint.SetColor(color as CoreValueColor);
						}
						NeedsRedraw = true;
						break;
					case "MinorTickDivisions":
						minorTickDivisions = ((CoreValue)member).ValueAsInt();
						break;
					case "MinorTickStrokeWidth":
						minorTickThickness = ((CoreValue)member).ValueAsFloat();
						AllocateMinorTickPaint();
						NeedsRedraw = true;
						break;
					case "MinorTickStrokeColor":
						CoreValue miColor = CoreValueRef.DereferenceValue(member as CoreValue);	
						if(miColor is CoreValueColor)
						{
							AllocateMinorTickPaint();	
							minorTickPaint.SetColor(miColor as CoreValueColor);
						}
						NeedsRedraw = true;
						break;
					case "MinorTickStrokeLength":
						minorTickLengthPercent = ((CoreValue)member).ValueAsFloat();
						break;
					case "MinorTickAlignment":
						minorTickVertAlign = Enums.ParseCircularVertAlign(((CoreValue)member).ValueAsString());
						break;
					default:
						break;	
				}
			}
			catch(Exception ex)
			{
				Trace.Debug("Error in UpdateMember() for CircularScaleView");	
			}
		}
		
		/// <summary>
		/// The end angle is always start plus sweep, so a start of 135 with a sweep of 270 gives an
		/// end of 405, and the drawing arc equals the sweep in radians.
		/// </summary>
		private void CalculateBaseAngles()
		{
			startAngle = (float)Util.CalculateStartAngleFromSweepAndRotation(rotationAngle, sweepAngle);
			startAngleRadians = Util.DegreesToRadians(startAngle);
			endAngle = startAngle + sweepAngle;
			endAngleRadians = Util.DegreesToRadians(endAngle);
		}
		
		
		
		
		
		protected void AllocateMajorTickPaint()
		{
				if(majorTickPaint == null)
				{
					majorTickPaint = new Paint();	
				}
		}
		
		protected void AllocateMinorTickPaint()
		{
				if(minorTickPaint == null)
				{
				   minorTickPaint = new Paint();
				}
		}
		
		public override void Draw (Graphics context)
		{
			// A hidden view draws nothing, including tick sets that already have a colour.
			if(!isVisible) return;
			
			// Ticks without a colour are not drawn.
			if(majorTickPaint != null && majorTickPaint.paintColor != null)
				DrawMajorTicks(context);
			if(minorTickPaint != null && minorTickPaint.paintColor != null)
				DrawMinorTicks(context);
		}
		
		protected void DrawMajorTicks(Graphics context)
		{
			savedStates.Push(context.Save());
			
			// Angles grow clockwise on screen because GDI+ y coordinates point down.
			float arc = endAngleRadians - startAngleRadians;
			float innerRadius = (innerRadiusPercent / 100.0f) * (width / 2.0f);
			float outerRadius = (outerRadiusPercent / 100.0f) * (width / 2.0f);
			
			float originX = width * 0.5f;
			float originY = height * 0.5f;
			context.TranslateTransform(originX, originY);
			
			
			Brush brush = null;
			// Draw calls this only once a colour has arrived.
			ApplyColorToPaint(majorTickPaint.paintColor, out brush);
			Pen majorTickPen = new Pen(brush, majorTickThickness);
			
			// draw the lines
			for(int i = 0; i < majorTickDivisions+1; i++)
			{
				float divisionPercent = (float)i / (float)majorTickDivisions;	
				float divisionAngle = startAngleRadians + (arc * divisionPercent);
				
				float cos = (float)Math.Cos (divisionAngle);
				float sin = (float)Math.Sin (divisionAngle);
				
				float innerX = (innerRadius * cos);
				float innerY = (innerRadius * sin);
				float outerX = (outerRadius * cos);
				float outerY = (outerRadius * sin);
				
				context.DrawLine(majorTickPen, innerX, innerY, outerX, outerY);
				
			}
			// The pen and brush are created on each pass, so they are released here rather than
			// kept on the view.
			majorTickPen.Dispose();
			brush.Dispose();
			
			context.Restore(savedStates.Pop());
		}
		
		protected void DrawMinorTicks(Graphics context)
		{
			savedStates.Push(context.Save());
			
			float arc = endAngleRadians - startAngleRadians;
			// The length is in the same percent units as the radii, e.g. inner 70, outer 90 and
			// length 50 give 10.
			float lineLength = ((outerRadiusPercent - innerRadiusPercent) * (minorTickLengthPercent/100.0f));
			float halfLineLength = lineLength / 2.0f;
			float bandMiddle = (innerRadiusPercent + outerRadiusPercent) / 2.0f;
			float outerRing = width / 2.0f;
			
			float originX = width * 0.5f;
			float originY = height * 0.5f;
			context.TranslateTransform(originX, originY);
			
			// Minor positions are spread over every subdivision of every major division, e.g. 4
			// major and 5 minor divisions give 21 positions.
			int totalTicks = (majorTickDivisions * minorTickDivisions) + 1;
			
			Brush brush = null;
			ApplyColorToPaint(minorTickPaint.paintColor, out brush);
			Pen minorTickPen = new Pen(brush, minorTickThickness);
			
			// Starting at 1 leaves out position 0, which holds the first major tick.
			for(int i = 1; i < totalTicks; i++)
			{
				// skip the major ticks
				if(i % minorTickDivisions != 0)
				{
					float divisionPercent = (float)i / (float)(totalTicks - 1);	
					float divisionAngle = startAngleRadians + (arc * divisionPercent);
				
					float cos = (float)Math.Cos (divisionAngle);
					float sin = (float)Math.Sin (divisionAngle);
					
					float innerX = 0;
					float innerY = 0;
					float outerX = 0;
					float outerY = 0;
				
				switch(minorTickVertAlign)
				{
					case CircularVertAlign.Inner:
						// Inner alignment starts at the inner radius and runs outward, 70 to 80
						// percent in the example.
						innerX = (innerRadiusPercent / 100.0f) * outerRing * cos;
						innerY = (innerRadiusPercent / 100.0f) * outerRing * sin;
						outerX = ((innerRadiusPercent + lineLength)/ 100.0f) * outerRing * cos;
						outerY = ((innerRadiusPercent + lineLength )/ 100.0f) * outerRing * sin;
						break;
					case CircularVertAlign.Center:
						// The tick is centred in the band between the two radii.
						lineLength = lineLength / 2;
						// In the example the band middle is 80 and the half length 5, so the tick
						// runs from 75 to 85 percent.
						innerX = ((bandMiddle - halfLineLength)/ 100.0f) * outerRing * cos;
						innerY = ((bandMiddle - halfLineLength)/ 100.0f) * outerRing * sin;
						outerX = ((bandMiddle + halfLineLength)/ 100.0f) * outerRing * cos;
						outerY = ((bandMiddle + halfLineLength)/ 100.0f) * outerRing * sin;
						break;
					case CircularVertAlign.Outer:
						// Outer alignment starts at the outer radius and runs inward, 90 to 80
						// percent in the example.
						innerX = (outerRadiusPercent / 100.0f) * outerRing * cos;
						innerY = (outerRadiusPercent / 100.0f) * outerRing * sin;
						outerX = ((outerRadiusPercent - lineLength)/ 100.0f) * outerRing * cos;
						outerY = ((outerRadiusPercent - lineLength)/ 100.0f) * outerRing * sin;
						break;
					default:
						return;	
				}
					
					
					
					context.DrawLine(minorTickPen, innerX, innerY, outerX, outerY);
				}
			}
			minorTickPen.Dispose();
			brush.Dispose();
			
			
			// Restoring here undoes the translation, so the next draw call starts from the
			// original transform.
			context.Restore(savedStates.Pop());
		}
		
		/// <summary>
		/// Both paints are released and set to null before the base class runs its own disposal.
		/// </summary>
		public override void Dispose ()
		{
			if(majorTickPaint != null)
			{
				majorTickPaint.Dispose();
				majorTickPaint = null;
			}
			if(minorTickPaint != null)
			{
				minorTickPaint.Dispose();
				minorTickPaint = null;
			}
			base.Dispose ();
		}
		
		
		
	}
}
