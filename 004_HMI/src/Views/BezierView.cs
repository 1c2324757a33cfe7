/*
 * Draws one cubic Bezier curve taken from an eight-float "Points" array. When Points changes, the
 * curve is first built from the raw values to measure its bounds. Those bounds are written back as
 * X, Y, Width and Height on the underlying struct. The curve is then rebuilt with this.x and
 * this.y subtracted, and that path is the one Draw strokes. The single path field is disposed
 * whenever it is replaced and again in Dispose.
 */
using System;
using HMI.Core;
using HMI.Utils;

namespace HMI.Views
{
	internal class BezierView: PaintedObjectView
	{
		/// <summary>
		/// Null until a Points array with exactly eight values arrives; this view owns it and
		/// disposes it.
		/// </summary>
		protected System.Drawing.Drawing2D.GraphicsPath path = null;
		public BezierView(CoreStruct coreStruct, DisplayObjectView theParentView = null): base(coreStruct, theParentView)
		{
		}


		//-------------------------------------------------------------------------------
		public override void Dispose()
		{
			if (path != null)
			{
				path.Dispose();
				path = null;
			}

			base.Dispose();
		}

		//-------------------------------------------------------------------------------
		protected override void Initialize()
		{
			base.Initialize();

			RectIsDirty = true;
		}
		
		public override void UpdateMember(CoreObject member)
		{
			base.UpdateMember(member);

			try {
				// Only Points is handled here, after the base class has processed the member; any
				// exception is swallowed and traced.
				switch (member.Name)
				{
				case "Points":
					OpenBezierFromPoints(member);
					break;
				}
			} catch(Exception) {
				Trace.Debug("Error in UpdateMember() for BezierView");
			}
		}

		//---------------------------------------------------------------------------
		protected System.Drawing.Drawing2D.GraphicsPath OpenBezierFromPoints(CoreObject member)
		{
			try
			{
				CoreArray points = member as CoreArray;
				float[] values = points.GetValuesAsFloatArray();

				if (values != null)
				{
					// Four control points need exactly eight values as x,y pairs; any other count
					// returns null and leaves the existing path as it was.
					if (values.Length != 8)
						return null;

					if (path != null)
						path.Dispose();
					path = new System.Drawing.Drawing2D.GraphicsPath();
					// This path uses unshifted coordinates and serves only to measure the curve's
					// bounds.
					path.AddBezier(new System.Drawing.PointF(values[0], values[1]), new System.Drawing.PointF(values[2], values[3]), new System.Drawing.PointF(values[4], values[5]), new System.Drawing.PointF(values[6], values[7]));


					if (path != null)
					{
						System.Drawing.RectangleF rect = new System.Drawing.RectangleF();
						rect = path.GetBounds();

						coreStruct.SetMemberFloatValue("X", rect.Left);
						coreStruct.SetMemberFloatValue("Y", rect.Top);
						coreStruct.SetMemberFloatValue("Width", rect.Width);
						coreStruct.SetMemberFloatValue("Height", rect.Height);

						// The measuring path is replaced by one shifted by the view's x and y, so
						// x = 10, y = 5 turns the point (12, 7) into (2, 2).
						path.Dispose();
						path = new System.Drawing.Drawing2D.GraphicsPath();
						path.AddBezier(new System.Drawing.PointF(values[0] - this.x, values[1] - this.y), new System.Drawing.PointF(values[2] - this.x, values[3] - this.y), new System.Drawing.PointF(values[4] - this.x, values[5] - this.y), new System.Drawing.PointF(values[6] - this.x, values[7] - this.y));
					}

					return path;
				}

			}
			catch(Exception)
			{ }

			// Reached when the member is not a CoreArray, when its values are null, or when any
			// exception is thrown.
			return null;
		}



		//-------------------------------------------------------------------------------
		public override void Draw(System.Drawing.Graphics g)
		{
			if (!isVisible)
				return;
			
			// The curve is only stroked; a fill paint is never used here.
			if (path != null)
			{
				if (strokePaint != null)
					g.DrawPath(strokePaint, path);
			}
		}
	}
}
