/*
 * Software renderer for GameLib surfaces, each backed by a Bitmap. SetDestination and
 * PrepareSource choose the surfaces. BeginScene locks their pixels into destBits and srcBits,
 * Render reads and writes those pixels through At and Blend, and EndScene unlocks them, so Render
 * must run between BeginScene and EndScene. Blend applies the modulator colour to every pixel it
 * draws. Fill, Blt and Present open their own GDI+ Graphics and do not use the scene fields.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Windows.Forms;

namespace GameLib {
    // GraphicDevice クラスの描画処理です。
    // 各サーフェスは 32 ビット ARGB のビットマップです。Render は画素を直接合成し、
    // それ以外は System.Drawing (GDI+) で描画します。
    public partial class GraphicDevice {
        /// <summary>
        /// BeginScene sets these four fields and EndScene sets them back to null; sceneSrc stays
        /// null when no source was prepared, which tells EndScene to skip the second unlock.
        /// </summary>
        Bitmap sceneDest = null;            // BeginScene から EndScene までの描画先
        Bitmap sceneSrc = null;             // BeginScene から EndScene までの描画元
        BitmapData destBits = null;         // 固定した描画先の画素
        BitmapData srcBits = null;          // 固定した描画元の画素

        // コンストラクタ
        // 変調色は不透明な白で始まるので、テクスチャはそのまま描画されます。
        public GraphicDevice() {
            modulator = Color.White;
        }

        #region オフスクリーン サーフェスの生成

        // CreateTextureメソッド
        // テクスチャを生成し、引数で与えた画像の画素を写します。colorKey の画素は透明になります。
        public Texture CreateTexture(Bitmap bitmap, Color colorKey) {
            ThrowIfDisposed();
            Texture texture = new Texture(IntPtr.Zero, bitmap.Size);
            // new Bitmap(bitmap) makes a separate bitmap, so the caller may dispose its own
            // afterwards.
            texture.bitmap = new Bitmap(bitmap);
            // Pixels that match colorKey get alpha 0, and Blend returns early for them, so they
            // never reach the destination.
            texture.bitmap.MakeTransparent(colorKey);
            return texture;
        }

        // CreateRenderTargetメソッド
        // 黒で塗りつぶした描画先の オフスクリーン サーフェスを生成します。
        public RenderTarget CreateRenderTarget(int width, int height) {
            ThrowIfDisposed();
            RenderTarget target = new RenderTarget(IntPtr.Zero, new Size(width, height));
            // A new ARGB bitmap starts fully transparent, so the Fill below is what makes every
            // target start as opaque black.
            target.bitmap = new Bitmap(width, height, PixelFormat.Format32bppArgb);
            Fill(target, Color.Black);
            return target;
        }

        #endregion

        #region 描画先と描画元

        // SetDestinationメソッド
        // 描画先を設定します。
        public void SetDestination(RenderTarget dest) {
            ThrowIfDisposed();
            // Only the reference is stored; the next BeginScene locks this target's bitmap.
            currentDest = dest;
        }

        // PrepareSourceメソッド
        // 描画元のテクスチャを設定します。
        public void PrepareSource(Texture src) {
            ThrowIfDisposed();
            currentSrc = src;
        }

        // UnprepareSourceメソッド
        // 描画元のテクスチャを外します。
        public void UnprepareSource() {
            ThrowIfDisposed();
            // With no source, BeginScene locks only the destination, so only the colour-only
            // Render can then be used; the two-rectangle Render needs a source prepared before
            // BeginScene.
            currentSrc = null;
        }

        // SetPresentTargetメソッド
        // Present で表示するウィンドウを設定します。
        public void SetPresentTarget(Control window) {
            ThrowIfDisposed();
            currentWindow = window;
        }

        #endregion

        #region 描画処理

        // BeginSceneメソッド
        // 現在の描画先への Render の一連の呼び出しを始めます。
        // 描画先と描画元の画素は EndScene まで固定されます。
        public void BeginScene() {
            ThrowIfDisposed();
            sceneDest = currentDest.bitmap;
            // Both bitmaps are locked as 32-bit ARGB, which matches the one uint per pixel that At
            // and Blend use.
            destBits = Lock(sceneDest, ImageLockMode.ReadWrite);
            if (currentSrc != null) {
                sceneSrc = currentSrc.bitmap;
                srcBits = Lock(sceneSrc, ImageLockMode.ReadOnly);
            }
        }

        // EndSceneメソッド
        // BeginScene で始めた描画を終えます。
        public void EndScene() {
            ThrowIfDisposed();
            // Unlocking a ReadWrite lock writes the blended pixels back into the bitmap.
            sceneDest.UnlockBits(destBits);
            if (sceneSrc != null)
                sceneSrc.UnlockBits(srcBits);
            sceneDest = sceneSrc = null;
            destBits = srcBits = null;
        }

        // Renderメソッド
        // 描画元の source の部分を、現在の描画先の destination に拡大縮小して描画します。
        // 各チャンネル (アルファを含む) は変調色の値 / 255 倍され、アルファで合成されます。
        // source の幅が負の場合は、その部分を左右反転して描画します。
        public unsafe void Render(Rectangle destination, Rectangle source) {
            ThrowIfDisposed();
            bool mirror = source.Width < 0;
            if (mirror)
                source = new Rectangle(source.X + source.Width + 1, source.Y, -source.Width, source.Height);
            // Only destination pixels inside the target are visited, so a rectangle that lies
            // partly off the target is clipped. A destination of zero size gives an empty area, so
            // the divisions below never run for it.
            Rectangle area = Rectangle.Intersect(destination, new Rectangle(0, 0, destBits.Width, destBits.Height));
            for (int y = area.Top; y < area.Bottom; y++) {
                // Integer division picks the nearest row. With a destination height of 2 and a
                // source height of 1, rows 0 and 1 both map to source.Y.
                int sy = source.Y + (y - destination.Y) * source.Height / destination.Height;
                for (int x = area.Left; x < area.Right; x++) {
                    // sx starts as an offset across the source width. With a destination width of
                    // 4 and a source width of 2, x = 0, 1, 2, 3 gives 0, 0, 1, 1.
                    int sx = (x - destination.X) * source.Width / destination.Width;
                    // When mirrored, the offset is counted back from the right edge, so offset 0
                    // reads column Right-1.
                    sx = mirror ? source.Right - 1 - sx : source.X + sx;
                    // Texels outside the source bitmap are skipped and leave the destination pixel
                    // as it was.
                    if (sx >= 0 && sy >= 0 && sx < srcBits.Width && sy < srcBits.Height)
                        Blend(x, y, *At(srcBits, sx, sy));
                }
            }
        }

        // Renderメソッド
        // 描画元なしで destination を変調色で塗ります (アルファで合成)。
        // Rectangle.Empty は描画先全体を表します。
        public void Render(Rectangle destination) {
            ThrowIfDisposed();
            // Empty has X and Y of 0, so setting only its size covers the whole target.
            if (destination == Rectangle.Empty)
                destination.Size = currentDest.GetSize();
            Rectangle area = Rectangle.Intersect(destination, new Rectangle(0, 0, destBits.Width, destBits.Height));
            // Each pixel blends opaque white, so the modulator alone decides the colour. A
            // modulator of (128,255,255,255) over black gives about (255,128,128,128).
            for (int y = area.Top; y < area.Bottom; y++)
                for (int x = area.Left; x < area.Right; x++)
                    Blend(x, y, 0xFFFFFFFF);
        }

        // Fillメソッド
        // 描画先全体を一色で塗りつぶします。
        public void Fill(RenderTarget target, Color color) {
            ThrowIfDisposed();
            // Clear replaces every pixel with no blending, alpha included, so Color.Transparent
            // leaves a fully transparent target.
            using (Graphics g = OpenGraphics(target))
                g.Clear(color);
        }

        // Bltメソッド
        // src の srcRect の部分を、dest の destLocation にそのまま転送します。
        // Rectangle.Empty は src 全体を表します。
        public void Blt(RenderTarget dest, Point destLocation, RenderTarget src, Rectangle srcRect) {
            ThrowIfDisposed();
            // Empty has origin 0,0, so only its size is set, and the whole source is copied.
            if (srcRect == Rectangle.Empty)
                srcRect.Size = src.GetSize();
            using (Graphics g = OpenGraphics(dest)) {
                // SourceCopy writes source pixels as they are, alpha included, so a transparent
                // source clears the pixels under it.
                g.CompositingMode = CompositingMode.SourceCopy;
                // The destination rectangle has the same size as srcRect, so nothing is scaled,
                // and GDI+ clips any part outside dest.
                g.DrawImage(src.bitmap, new Rectangle(destLocation, srcRect.Size), srcRect, GraphicsUnit.Pixel);
            }
        }

        // Presentメソッド
        // target を SetPresentTarget で設定したウィンドウのクライアント領域に表示します。
        public void Present(RenderTarget target) {
            ThrowIfDisposed();
            // This Graphics is not opened through OpenGraphics, so the stretch to the client area
            // uses the default GDI+ interpolation.
            using (Graphics g = currentWindow.CreateGraphics())
                g.DrawImage(target.bitmap, currentWindow.ClientRectangle);
        }

        #endregion

        // 画素をぼかさずに描く Graphics を target に対して開きます。
        static Graphics OpenGraphics(RenderTarget target) {
            Graphics g = Graphics.FromImage(target.bitmap);
            // NearestNeighbor together with PixelOffsetMode.Half draws each pixel as a whole
            // block, without blended or half-pixel-shifted edges.
            g.InterpolationMode = InterpolationMode.NearestNeighbor;
            g.PixelOffsetMode = PixelOffsetMode.Half;
            return g;
        }

        static BitmapData Lock(Bitmap bitmap, ImageLockMode mode) {
            return bitmap.LockBits(new Rectangle(Point.Empty, bitmap.Size), mode, PixelFormat.Format32bppArgb);
        }

        /// <summary>
        /// Stride is the byte length of a row and may include padding, so rows are stepped in bytes
        /// and columns in 4-byte pixels. There is no bounds check, so callers must keep x and y
        /// inside the bitmap.
        /// </summary>
        static unsafe uint* At(BitmapData bits, int x, int y) {
            return (uint*)((byte*)bits.Scan0 + y * bits.Stride) + x;
        }

        // color (ARGB) の各チャンネルに変調色を掛け、描画先の (x, y) にアルファで合成します。
        unsafe void Blend(int x, int y, uint color) {
            // The effective source alpha is the texel alpha scaled by the modulator alpha; for
            // example, 255 * 128 / 255 = 128.
            int a = (int)(color >> 24) * modulator.A / 255;
            if (a == 0)
                return;
            uint* pixel = At(destBits, x, y);
            // ToArgb() of -1 is 0xFFFFFFFF, opaque white. Every channel then keeps its value, so
            // the pixel is simply replaced.
            if (a == 255 && modulator.ToArgb() == -1) {
                *pixel = color;     // 不透明な白の変調色は画素を変えません。
                return;
            }
            // under is the part of the destination alpha that still shows through. alpha = a +
            // under is the alpha of the result, and because a > 0 here, the divisions below never
            // divide by zero.
            int under = (int)(*pixel >> 24) * (255 - a) / 255;
            int alpha = a + under;
            // Each channel is the alpha-weighted average of the modulated source and the
            // destination. A red texel under a modulator alpha of 128 over opaque blue gives
            // a=128, under=127 and alpha=255, so r = 255*128/255 = 128 and b = 255*127/255 = 127.
            int r = ((int)(color >> 16 & 0xFF) * modulator.R / 255 * a + (int)(*pixel >> 16 & 0xFF) * under) / alpha;
            int g = ((int)(color >> 8 & 0xFF) * modulator.G / 255 * a + (int)(*pixel >> 8 & 0xFF) * under) / alpha;
            int b = ((int)(color & 0xFF) * modulator.B / 255 * a + (int)(*pixel & 0xFF) * under) / alpha;
            *pixel = (uint)(alpha << 24 | r << 16 | g << 8 | b);
        }
    };
}
