/*
 * Shows a bitmap named by the struct's Source member. UpdateMember records the source path and
 * marks the image dirty, and PostUpdate then calls UpdateImage. UpdateImage resolves the path
 * through the theme lookup, falling back to the draw engine's part-image folder. It loads the file
 * into a fresh bitmap and writes the bitmap's pixel size into the LayoutParams struct's Width and
 * Height inside one transaction. Draw either stretches the bitmap into drawRect or draws it at its
 * own size, then outlines drawRect when a stroke paint is set.
 */
using System;
using System.Drawing;
using HMI.Core;
using HMI.Utils;
using HMI.Layouts;

namespace HMI.Views
{
    class ImageView : PaintedObjectView
    {
        #region Properties
        Bitmap image;
        Boolean scaleToFit;

        /// <summary>
        /// Read from the struct in Initialize and used only to look up the themed image path.
        /// </summary>
        protected String themeName;
        protected String partType;


        /// <summary>
        /// Set when Source changes and cleared at the start of UpdateImage, so each Source update
        /// loads the file at most once.
        /// </summary>
        private bool ImageIsDirty { set; get; }

        private string sourcePath;
        private string imagePath;
        #endregion

        #region Constructor
        public ImageView(CoreStruct coreStruct, DisplayObjectView theParentView = null)
            : base(coreStruct, theParentView)
        {
        }

        #endregion

        #region Private Methods

        protected override void Initialize()
        {
            base.Initialize();
            
            image = null;
            scaleToFit = true;

            Util.GetThemeInfo(coreStruct, out themeName, out partType);
        }


        public override void Dispose()
        {
            if (image != null)
            {
                image.Dispose();
                image = null;
            }

            base.Dispose();
        }

        /// <summary>
        /// Source only records the path, and loading waits until PostUpdate. Both members mark the
        /// rectangle dirty because the image size or scaling affects placement. A member that is
        /// not a CoreValue fails the cast, and the exception is caught and traced.
        /// </summary>
        public override void UpdateMember(CoreObject member)
        {
              
            base.UpdateMember(member);

            try
            {
                switch (member.Name)
                {
                    case "Source":
                        this.sourcePath = ((CoreValue)member).ValueAsString(false);
                        this.ImageIsDirty = true;
                        this.RectIsDirty = true;

                        break;

                    case "ScaleToFit":
                        this.scaleToFit = ((CoreValue)member).ValueAsBool();
                        this.RectIsDirty = true;
                        break;

                }
            }
            catch (Exception)
            {
                Trace.Debug("Error in UpdateMember() for ImageView");
            }
        }

        public override void PostUpdate()
        {
            base.PostUpdate();

            UpdateImage();
        }

        public void UpdateImage()
        {
            // Does nothing unless Source has changed since the last load and a source path has
            // been set.
            if (this.ImageIsDirty && this.sourcePath != null)
            {
                this.ImageIsDirty = false;

                this.imagePath = Util.FindImagePathForTheme(this.sourcePath, this.themeName, this.partType);

                // check for images instead of themes
                if ( this.imagePath == null )
                {
                  // When no themed image is found, the path becomes the draw engine's part-image
                  // folder and Source joined with a slash.
                  this.imagePath = FenriRa.DrawEngine.currentPartImagePath + "/" + this.sourcePath;
                }

                if (this.imagePath != null)
                {
                    try
                    {
                        // The bitmap is copied out of the file's image, so it does not need the
                        // stream kept open, and the previous bitmap is released.
                        using (System.IO.FileStream fileStream = System.IO.File.OpenRead(this.imagePath))
                        using (System.Drawing.Image loaded = System.Drawing.Image.FromStream(fileStream))
                        {
                            if (image != null)
                                image.Dispose();
                            image = new Bitmap(loaded);
                        }
                    } 
                    catch (Exception)
                    {
                        Trace.Debug("Error in UpdateImage() for ImageView");
                    }

                    // If loading throws before a new bitmap is made, the previous bitmap stays in
                    // place, and its size is the one written below.
                    if ( image != null )
                    {
                        CoreObject obj = this.coreStruct.GetMember("LayoutParams");
                        if ( obj != null )
                        {
                            CoreStruct layoutParams = (CoreStruct)obj;

                            // Width and Height are written inside one transaction, with the pixel
                            // size as decimal strings; for example, a 64x32 image writes "64" and
                            // "32".
                            layoutParams.BeginTransaction();

                            layoutParams.SetMemberStringValue("Width", image.Width.ToString());
                            layoutParams.SetMemberStringValue("Height", image.Height.ToString());

                            layoutParams.EndTransaction();
                        }
                    }
                }

                // A redraw is requested even when loading failed, whenever a dirty Source was
                // processed.
                this.NeedsRedraw = true;
            }
        }

        public override void Draw(Graphics g)
        {
            if (this.isVisible && image != null)
            {
                // The whole bitmap is stretched into drawRect, or drawn at its own size from the
                // corner of drawRect when ScaleToFit is off.
                RectangleF sourceRect = new RectangleF(0, 0, (float)image.Size.Width, (float)image.Size.Height);
                // For example, a 100x50 bitmap with drawRect at (10,10) sized 200x200 fills the
                // whole 200x200 area when scaling, or covers 100x50 starting at (10,10) when it is
                // not scaling.
                RectangleF destRect = scaleToFit ? drawRect : new RectangleF(drawRect.Location, sourceRect.Size);

                g.DrawImage(image, destRect, sourceRect, GraphicsUnit.Pixel);

                if ( this.strokePaint != null )
                {
                   // The outline follows drawRect rather than the picture, so with ScaleToFit off
                   // it can be larger or smaller than the image drawn.
                   g.DrawRectangle(this.strokePaint, drawRect.X, drawRect.Y, drawRect.Width, drawRect.Height);
                }

            }

        }
        #endregion
    }
}
