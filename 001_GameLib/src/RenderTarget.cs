/*
 * An offscreen surface that callers draw on with GDI+ by pairing GetGraphics with ReleaseGraphics
 * around their drawing.
 */
using System;
using System.Drawing;

namespace GameLib {
    // RenderTarget クラスは、描画先のオフスクリーン サーフェスを表現するクラスです。
    public sealed class RenderTarget : GraphicObject {
        internal RenderTarget(IntPtr ddSurface, Size surfaceSize)
            : base(ddSurface, surfaceSize) {
        }

        // GetGraphicsメソッド
        // このサーフェスに描画する Graphics を取得します。
        public Graphics GetGraphics() {
            ThrowIfDisposed();
            // The returned Graphics draws into the bitmap field. ReleaseGraphics flushes pending
            // operations before disposing it.
            return Graphics.FromImage(bitmap);
        }

        // ReleaseGraphicsメソッド
        // GetGraphics で取得した Graphics の描画を反映して解放します。
        public void ReleaseGraphics(Graphics g) {
            ThrowIfDisposed();
            g.Flush();
            g.Dispose();
        }
    };
}
