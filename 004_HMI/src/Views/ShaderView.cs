/*
 * Builds a gradient brush lazily: isDirty starts true, and reading NativeShader runs
 * UpdateNativeShader once, then clears the flag; the base update does nothing, so the brush stays
 * null unless an override assigns it.
 */
using HMI.Core;

namespace HMI.Views {
    public class ShaderView : DisplayObjectView {
        public bool isDirty;

        protected System.Drawing.Drawing2D.LinearGradientBrush shader;

        public System.Drawing.Drawing2D.LinearGradientBrush NativeShader {
            get {
                if (isDirty) {
                    UpdateNativeShader();
                    isDirty = false;
                }
                return shader;
            }
        }

        public override void Dispose() {
            // Goes through the getter, so a dirty view is updated before disposal; a null brush is
            // skipped.
            NativeShader?.Dispose();
            base.Dispose();
        }

        public ShaderView(CoreStruct shaderObj, DisplayObjectView theParentView) : base(shaderObj, theParentView) {
            isDirty = true;
            shader = null;
        }

        public virtual void UpdateNativeShader() {
        }
    }
}
