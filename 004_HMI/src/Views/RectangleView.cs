using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using HMI.Core;
using HMI.Utils;

namespace HMI.Views
{
	/// <summary>
	/// Draws a plain rectangle when Radius is exactly zero; otherwise it draws a rounded rectangle,
	/// or a capsule once the radius reaches half the shorter side.
	/// </summary>
	internal class RectangleView: PaintedObjectView
	{
		public float radius = 0;
		public RectangleView(CoreStruct coreStruct, DisplayObjectView theParentView = null): base(coreStruct, theParentView)
		{
		}

		//-------------------------------------------------------------------------------
		public override void UpdateMember(CoreObject member)
		{
			base.UpdateMember(member);

			try {
				switch (member.Name)
				{
				case "Radius":
					// If the member is not a CoreValue, the cast yields null and the exception is
					// caught below, so radius keeps its previous value.
					radius = (member as CoreValue).ValueAsFloat();
					break;
				}
			} catch(Exception) {
				Trace.Debug("Error in UpdateMember() for RectangleView");
			}
		}


		//-------------------------------------------------------------------------------
		public override void Draw(Graphics g)
		{
			if (!isVisible)
				return;
			
			// Exact comparison: a negative radius takes the rounded branch, where GetRoundedRect
			// still builds a plain rectangle path for any radius <= 0.
			if (radius == 0)
			{
				// The fill is shifted half a pixel up and left of the outline; the rounded branch
				// uses the same offset, so change both together.
				if (fillPaint != null)
					g.FillRectangle(fillPaint, drawRect.X - 0.5f, drawRect.Y - 0.5f, drawRect.Width, drawRect.Height); 

				if (strokePaint != null)
					g.DrawRectangle(strokePaint, drawRect.X, drawRect.Y, drawRect.Width, drawRect.Height);
			}
			else {
				if (fillPaint != null)
					FillRoundRectangle(g, fillPaint, drawRect.X - 0.5f, drawRect.Y - 0.5f, drawRect.Width, drawRect.Height, radius);

				if (strokePaint != null)
					DrawRoundRectangle(g, strokePaint, drawRect.X, drawRect.Y, drawRect.Width, drawRect.Height, radius);
			}
		}
		
		/// <summary>
		/// Fills the rounded rectangle path.
		/// </summary>
		/// <remarks>
		/// This wraps the call to FillRoundRectangle.
		/// </remarks>
		public void FillRoundRectangle(Graphics g, Brush brush, int x, int y, int width, int height, int radius)
		{
			float fx = Convert.ToSingle(x);
			float fy = Convert.ToSingle(y);
			float fwidth = Convert.ToSingle(width);
			float fheight = Convert.ToSingle(height);
			float fradius = Convert.ToSingle(radius);
			FillRoundRectangle(g, brush, fx, fy, fwidth, fheight, fradius);
		}

		/// <summary>
		/// Fills the rounded rectangle path.
		/// </summary>
		/// <remarks>
		/// This wraps the call to FillRoundRectangle.
		/// </remarks>
		public void FillRoundRectangle(Graphics g, Brush brush, float x, float y, float width, float height, float radius)
		{
			RectangleF baseRect = new RectangleF(x, y, width, height);
			using (GraphicsPath gp = GetRoundedRect(baseRect, radius))
				g.FillPath(brush, gp);
		}
		

		/// <summary>
		/// Draws the rounded rectangle path.
		/// </summary>
		/// <remarks>
		/// This wraps the call to DrawRoundRectangle.
		/// </remarks>
		public void DrawRoundRectangle(Graphics g, Pen pen, int x, int y, int width, int height, int radius)
		{
			float fx = Convert.ToSingle(x);
			float fy = Convert.ToSingle(y);
			float fwidth = Convert.ToSingle(width);
			float fheight = Convert.ToSingle(height);
			float fradius = Convert.ToSingle(radius);
			DrawRoundRectangle(g, pen, fx, fy, fwidth, fheight, fradius);
		}

		/// <summary>
		/// Draws the rectangle.
		/// </summary>
		/// <remarks>
		/// This wraps the call to DrawRoundRectangle
		/// </remarks>
		public void DrawRoundRectangle(Graphics g, Pen pen, float x, float y, float width, float height, float radius)
		{
			RectangleF baseRect = new RectangleF(x, y, width, height);
			using (GraphicsPath gp = GetRoundedRect(baseRect, radius))
				g.DrawPath(pen, gp);
		}


		/// <summary>
		/// Creates the rounded rectangle path.
		/// </summary>
		private GraphicsPath GetRoundedRect(RectangleF baseRect, float radius)
		{
			// if corner radius is less than or equal to zero, 
			// return the original rectangle 
			GraphicsPath path;
			if(radius <= 0.0F) 
			{ 
				path = new GraphicsPath();
				path.AddRectangle(baseRect);
				path.CloseFigure();
			}
			// if the corner radius is greater than or equal to 
			// half the width, or height (whichever is shorter) 
			// then return a capsule instead of a lozenge 
			else if(radius >= (Math.Min(baseRect.Width, baseRect.Height)) / 2.0) 
			{ 
				return GetCapsule(baseRect);
			}
			// create the arc for the rectangle sides and declare 
			// a graphics path object for the drawing 
			else
			{ 
				// The arc box is a square of twice the radius. It is moved to each corner in turn,
				// clockwise from top left, and the path joins consecutive arcs with the straight
				// sides.
				float diameter = radius * 2.0F;
				SizeF sizeF = new SizeF(diameter, diameter);
				RectangleF arc = new RectangleF(baseRect.Location, sizeF); 
			
				path = new GraphicsPath();

				// top left arc 
				path.AddArc(arc, 180, 90);

				// top right arc 
				arc.X = baseRect.Right - diameter; 
				path.AddArc(arc, 270, 90);

				// bottom right arc 
				arc.Y = baseRect.Bottom - diameter;
				path.AddArc(arc, 0, 90);

				// bottom left arc
				arc.X = baseRect.Left;
				path.AddArc(arc, 90, 90);

				path.CloseFigure(); 
			}
			return path;
		}

		/// <summary>
		/// Creates a capsule-based path, also known as a stadium or discorectangle.
		/// </summary>
		/// <remarks>
		/// The complete arc of the capsule is determined by the shorter side of the rectangle.
		/// For example, if the height is shorter than the width, the arcs will appear on the 
		/// top and bottom, and the remaining height will be a line between the arcs. If the
		/// width is the shortest side, the arcs will appear on the left and right and the 
		/// remaining width will be a line between the arcs. If the width and heights are the
		/// same, this produces a perfect circle based on the height and width of this rectangle.
		/// </remarks>
		private GraphicsPath GetCapsule(RectangleF baseRect)
		{
			float diameter;
			RectangleF arc;
			GraphicsPath path = new GraphicsPath();
			try 
			{
				// For 100x40 the diameter is 40: the left half circle spans 90 to 270 degrees at
				// X, and the right half spans 270 to 90 at X + 60.
				if(baseRect.Width > baseRect.Height)
				{
					// Then virtual pill shaped.
					// Use Height for the diameter sizes and add rectangle in the middle.

					// Define the left and right arcs
					diameter = baseRect.Height;
					SizeF sizeF = new SizeF(diameter, diameter); 
					arc = new RectangleF(baseRect.Location, sizeF); 
					path.AddArc(arc, 90, 180);

					arc.X = baseRect.Right - diameter; 
					path.AddArc(arc, 270, 180);
				}
				else if(baseRect.Width < baseRect.Height)
				{
					// Then virtual pill shaped.
					// Use Width for the diameter sizes and add rectangle in the middle.

					// Define the top and bottom arcs
					diameter = baseRect.Width;
					SizeF sizeF = new SizeF(diameter, diameter); 
					arc = new RectangleF(baseRect.Location, sizeF); 
					path.AddArc(arc, 180, 180);

					arc.Y = baseRect.Bottom - diameter; 
					path.AddArc(arc, 0, 180);
				}
				else 
				{
					// Then circle shaped.
					path.AddEllipse(baseRect);
				}
			}
			catch(Exception e)
			{
				Trace.Debug(e.Message);
				path.AddEllipse(baseRect);
			}
			finally
			{
				path.CloseFigure();
			}
			return path;
		}
	}
}
