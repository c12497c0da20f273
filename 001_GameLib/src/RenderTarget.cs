using System;
using System.Drawing;

namespace GameLib {
    // RenderTarget クラスは、描画先のオフスクリーン サーフェスを表現するクラスです。
    public sealed class RenderTarget : GraphicObject {
        /// <summary>
        /// Sealed, so nothing can derive from it; it keeps the base class's ownership of the
        /// surface.
        /// </summary>
        internal RenderTarget(IntPtr ddSurface, Size surfaceSize)
            : base(ddSurface, surfaceSize) {
        }
    };
}
