/*
 * Draws a bitmap as a nine-slice image, cutting it into a three-by-three grid by four edge widths
 * and stretching that grid over the view. UpdateMember records changes to position, size, the
 * "Slices" array and the "Source" image, and each change marks the layout dirty. BeforeDraw
 * rebuilds the source and destination rectangles once per dirty period, and Draw paints the nine
 * pieces from them. Corner pieces keep their pixel size while edge and center pieces stretch. The
 * view owns its bitmap and disposes it on replacement and in Dispose.
 */
using HMI.Core;
using HMI.Utils;
using System;
using System.Drawing;
using System.IO;
using FenriRa;

namespace HMI.Views
{
    // Decorator based object similar to the Image object but with slicing
    // support
    internal class SlicedImageView : PaintedObjectView
    {
        /// <summary>
        /// Positions inside the "Slices" array, so the member must list left, right, top and bottom
        /// widths in that order.
        /// </summary>
        private static int LeftSlice = 0;
        private static int RightSlice = 1;
        private static int TopSlice = 2;
        private static int BottomSlice = 3;

        /// <summary>
        /// Private copy of the loaded image; it is null until a "Source" loads, and Draw paints
        /// nothing while it stays null.
        /// </summary>
        private Bitmap bitmap;
        private int[] slices;
        /// <summary>
        /// Set by any member change that moves the grid, and cleared in BeforeDraw after the
        /// rectangles are rebuilt.
        /// </summary>
        private bool isSliceLayoutDirty;

        // Destination rects
        private RectangleF topLeftDest;
        private RectangleF topCenterDest;
        private RectangleF topRightDest;
        private RectangleF bottomLeftDest;
        private RectangleF bottomCenterDest;
        private RectangleF bottomRightDest;
        private RectangleF centerLeftDest;
        private RectangleF centerCenterDest;
        private RectangleF centerRightDest;

        // Source rects
        private RectangleF topLeftSrc;
        private RectangleF topCenterSrc;
        private RectangleF topRightSrc;
        private RectangleF bottomLeftSrc;
        private RectangleF bottomCenterSrc;
        private RectangleF bottomRightSrc;
        private RectangleF centerLeftSrc;
        private RectangleF centerCenterSrc;
        private RectangleF centerRightSrc;

        /// <summary>
        /// Filled by Util.GetThemeInfo in Initialize and passed to the image lookup for "Source".
        /// </summary>
        protected string themeName;
        protected string partType;

        public SlicedImageView(CoreStruct coreStruct, DisplayObjectView theParentView = null)
            : base(coreStruct, theParentView)
        {
        }

        protected override void Initialize()
        {
            base.Initialize();

            // Starts dirty so the first BeforeDraw computes rectangles.
            isSliceLayoutDirty = true;

            Util.GetThemeInfo(coreStruct, out themeName, out partType);
        }

        public override void Dispose()
        {
            // The bitmap belongs to this view, so it is released here before the base class is
            // disposed.
            if (bitmap != null)
            {
                bitmap.Dispose();
                bitmap = null;
            }

            base.Dispose();
        }

        public override void UpdateMember(CoreObject member)
        {
            // The base class handles the member first; this view then reacts to the names it uses.
            base.UpdateMember(member);

            try
            {
                switch (member.Name)
                {
                    case "X":
                    case "Y":
                    case "Width":
                    case "Height":
                        // A moved or resized view needs new destination rectangles, so only the
                        // flag is set and the work waits for BeforeDraw.
                        isSliceLayoutDirty = true;
                        break;

                    case "Slices":
                        {
                            CoreArray sliceArray = (CoreArray)member;
                            // The array is kept as given; UpdateSliceLayout reads its four entries
                            // through the index constants.
                            slices = sliceArray.GetValuesAsIntArray();
                            isSliceLayoutDirty = true;
                        }
                        break;

                    case "Source":
                        {
                            AllocateFillPaint();

                            string propertyValue = ((CoreValue)member).ValueAsString(false);
                            // The theme-specific image is tried first; when the lookup returns
                            // null, the name is read relative to the engine's current part image
                            // path.
                            string fileName = Util.FindImagePathForTheme(propertyValue, themeName, partType);
                            if (fileName == null)
                            {
                                fileName = DrawEngine.currentPartImagePath + "/" + propertyValue;
                            }

                            if (fileName != null)
                            {
                                // Copied out of the file's image, so the bitmap does not need the
                                // stream kept open; the stream is closed and the previous bitmap
                                // released.
                                using (FileStream fileStream = File.OpenRead(fileName))
                                using (Image loaded = Image.FromStream(fileStream))
                                {
                                    // The old bitmap is released only after the new image has
                                    // opened, so a failed load keeps the previous picture.
                                    if (bitmap != null)
                                        bitmap.Dispose();
                                    bitmap = new Bitmap(loaded);
                                }
                            }

                            isSliceLayoutDirty = true;
                        }
                        break;
                }

            }
            catch (Exception)
            {
                // Any failure in member handling, such as an unreadable file or a wrong member
                // type, is logged at debug level and swallowed, so earlier values stay in use.
                Trace.Debug("Error in UpdateMember() for SlicedImageView");
            }
        }

        /// <summary>
        /// Splits the bitmap and the view each into the same three-by-three grid. For a 30x30
        /// bitmap with all slices 10 in a 100-wide view, the source center column is 30-10-10 = 10
        /// pixels, the destination right column starts at 100-10 = 90, and the center column spans
        /// 100-10-10 = 80, so 10 source pixels stretch to 80.
        /// </summary>
        protected void UpdateSliceLayout()
        {
            // Without a bitmap the old rectangles are left as they were.
            if (bitmap == null)
            {
                return;
            }

            // Update source rect geomtry from slice set and image size

            int leftSide = 0;
            int rightSide = bitmap.Width - slices[RightSlice];
            int topSide = 0;
            int bottomSide = bitmap.Height - slices[BottomSlice];

            int topSliceDelta = slices[TopSlice];
            int bottomSliceDelta = slices[BottomSlice];

            // Height of the middle band, whatever the top and bottom slices leave of the image.
            int verticalCenterLen = bitmap.Height - topSliceDelta - bottomSliceDelta;

            int horizontalCenterLen = bitmap.Width - slices[LeftSlice] - slices[RightSlice];

            // Edge sources
            topLeftSrc = new RectangleF(leftSide, topSide, slices[LeftSlice], slices[TopSlice]);
            topCenterSrc = new RectangleF(slices[LeftSlice], topSide, horizontalCenterLen, slices[TopSlice]);
            topRightSrc = new RectangleF(rightSide, topSide, slices[RightSlice], slices[TopSlice]);

            bottomLeftSrc = new RectangleF(leftSide, bottomSide, slices[LeftSlice], slices[BottomSlice]);
            bottomCenterSrc = new RectangleF(slices[LeftSlice], bottomSide, horizontalCenterLen, slices[BottomSlice]);
            bottomRightSrc = new RectangleF(rightSide, bottomSide, slices[RightSlice], slices[BottomSlice]);

            centerLeftSrc = new RectangleF(leftSide, slices[TopSlice], slices[LeftSlice], verticalCenterLen);
            centerCenterSrc = new RectangleF(slices[LeftSlice], slices[TopSlice], horizontalCenterLen, verticalCenterLen);
            centerRightSrc = new RectangleF(rightSide, slices[TopSlice], slices[RightSlice], verticalCenterLen);


            // Update destination rect geomtry from slice set and view size

            leftSide = 0;
            // The right column starts at the view width and the rows are offset from drawRect; the
            // casts to int drop any fractional part.
            rightSide = (int)width - slices[RightSlice];
            topSide = (int)drawRect.Top;
            bottomSide = (int)drawRect.Bottom - slices[BottomSlice];

            topSliceDelta = slices[TopSlice];
            bottomSliceDelta = slices[BottomSlice];

            // The middle band takes up whatever height the top and bottom slices leave, so it is
            // the only part that grows or shrinks vertically.
            verticalCenterLen = (int)drawRect.Height - topSliceDelta - bottomSliceDelta;

            horizontalCenterLen = (int)drawRect.Width - slices[LeftSlice] - slices[RightSlice];

            // Edge destinations
            topLeftDest = new RectangleF(leftSide, topSide, slices[LeftSlice], slices[TopSlice]);
            topCenterDest = new RectangleF(slices[LeftSlice], topSide, horizontalCenterLen, slices[TopSlice]);
            topRightDest = new RectangleF(rightSide, topSide, slices[RightSlice], slices[TopSlice]);

            bottomLeftDest = new RectangleF(leftSide, bottomSide, slices[LeftSlice], slices[BottomSlice]);
            bottomCenterDest = new RectangleF(slices[LeftSlice], bottomSide, horizontalCenterLen, slices[BottomSlice]);
            bottomRightDest = new RectangleF(rightSide, bottomSide, slices[RightSlice], slices[BottomSlice]);

            // Middle-row pieces start below the top slice, offset from drawRect.Top.
            centerLeftDest = new RectangleF(leftSide, topSide + slices[TopSlice], slices[LeftSlice], verticalCenterLen);
            centerCenterDest = new RectangleF(slices[LeftSlice], topSide + slices[TopSlice], horizontalCenterLen, verticalCenterLen);
            centerRightDest = new RectangleF(rightSide, topSide + slices[TopSlice], slices[RightSlice], verticalCenterLen);
        }

        public override void BeforeDraw(Graphics g)
        {
            base.BeforeDraw(g);

            if (isSliceLayoutDirty)
            {
                // The rectangles are rebuilt before drawing so that Draw only reads cached
                // geometry.
                UpdateSliceLayout();
                isSliceLayoutDirty = false;
            }
        }

        public override void Draw(Graphics g)
        {
            if (bitmap == null)
            {
                return;
            }

            if (isVisible == false)
            {
                return;
            }

            // Each call maps one source cell to its destination cell in pixel units, stretching it
            // when the two sizes differ.
            g.DrawImage(bitmap, topLeftDest, topLeftSrc, GraphicsUnit.Pixel);
            g.DrawImage(bitmap, topCenterDest, topCenterSrc, GraphicsUnit.Pixel);
            g.DrawImage(bitmap, topRightDest, topRightSrc, GraphicsUnit.Pixel);

            g.DrawImage(bitmap, bottomLeftDest, bottomLeftSrc, GraphicsUnit.Pixel);
            g.DrawImage(bitmap, bottomCenterDest, bottomCenterSrc, GraphicsUnit.Pixel);
            g.DrawImage(bitmap, bottomRightDest, bottomRightSrc, GraphicsUnit.Pixel);

            g.DrawImage(bitmap, centerLeftDest, centerLeftSrc, GraphicsUnit.Pixel);
            g.DrawImage(bitmap, centerCenterDest, centerCenterSrc, GraphicsUnit.Pixel);
            g.DrawImage(bitmap, centerRightDest, centerRightSrc, GraphicsUnit.Pixel);
        }
    }
}
