/*
 * Owns the DirectDraw and Direct3D COM objects of a rendering device, along with the current
 * render target, source texture, window and modulation color that drawing calls read. Public
 * convenience overloads fill in defaults and forward to fuller overloads; for example, Render
 * builds a destination rectangle from a point. Disposal releases the COM pointers and sets a flag
 * that makes later calls throw ObjectDisposedException.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace GameLib {
    public partial class GraphicDevice : IDisposable {
        // Dispose メソッドが呼ばれたかどうかを示すフラグ
        bool disposed = false;

        unsafe IDirectDraw7* directDraw = null;                     // DirectDraw オブジェクトへのポインタ
        unsafe IDirectDrawSurface7* primarySurface = null;          // プライマリ サーフェスへのポインタ
        unsafe IDirect3D7* direct3D = null;                         // Direct3D オブジェクトへのポインタ
        unsafe IDirect3DDevice7* d3dDevice = null;                  // Direct3D デバイスへのポインタ

        RenderTarget currentDest = null;    // 現在の描画先
        /// <summary>
        /// Render reads this to size an empty source rectangle, so a source texture has to be
        /// current before Render is called with Rectangle.Empty.
        /// </summary>
        Texture currentSrc = null;          // 現在の描画元
        Control currentWindow;              // 現在の描画ウィンドウ

        Color modulator;                    // 画素の変調時に使用する色

        #region 公開プロパティ

        // IsDisposedプロパティ
        // 破棄済みかどうかを示します。
        public bool IsDisposed {
            get { return this.disposed; }
        }

        #endregion

        #region Dispose

        // Disposeの実質的な処理本体
        protected virtual unsafe void Dispose(bool disposing) {
            // 管理ポインタを解放
            if (this.d3dDevice != null) {
                // Releases the device first and DirectDraw last. Each pointer is set to null after
                // Release, so a repeated call skips it.
                Marshal.Release(new IntPtr(d3dDevice));
                d3dDevice = null;
            }

            if (this.direct3D != null) {
                Marshal.Release(new IntPtr(direct3D));
                direct3D = null;
            }

            if (this.primarySurface != null) {
                Marshal.Release(new IntPtr(primarySurface));
                primarySurface = null;
            }

            if (this.directDraw != null) {
                Marshal.Release(new IntPtr(directDraw));
                directDraw = null;
            }

            disposed = true;
        }

        // 破棄処理
        public void Dispose() {
            if (!this.IsDisposed) {
                Dispose(false);
                GC.SuppressFinalize(this);
            }
        }

        #endregion

        #region オフスクリーン サーフェスの生成

        // CreateTextureメソッド
        // テクスチャを生成し、引数で与えたファイルの画像を貼り付けます。
        public Texture CreateTexture(string filePath, Color colorKey) {
            // The using block disposes the loaded bitmap once the Bitmap overload returns or
            // throws.
            using (Bitmap bitmap = new Bitmap(filePath))
                return CreateTexture(bitmap, colorKey);
        }

        // CreateRenderTargetメソッド
        // 描画先の オフスクリーン サーフェスを生成します。
        public RenderTarget CreateRenderTarget(Size canvasSize) {
            return CreateRenderTarget(canvasSize.Width, canvasSize.Height);
        }

        #endregion

        #region 色変調

        // SetModulatorメソッド
        // 色変調時に使用する色を設定します。
        public Color SetModulator(Color c) {
            ThrowIfDisposed();
            // Returns the previous color so a caller can restore it after drawing, e.g. prev =
            // SetModulator(Color.Red), draw, then SetModulator(prev).
            Color prevModulator = modulator;
            modulator = c;

            return prevModulator;
        }

        #endregion

        #region 描画処理

        // Renderメソッド
        // サーフェスの指定領域と貼る画像のサイズを指定してサーフェスを描画します。
        // カレントの描画先が存在しない場合は何も起こりません。
        public void Render(Point destination, Rectangle source) {
            ThrowIfDisposed();

            // 矩形が空なら、テクスチャ全体のサイズで指定
            if (source == Rectangle.Empty)
                source.Size = currentSrc.GetSize();

            Rectangle destRect = new Rectangle(destination, source.Size);
            Render(destRect, source);
        }

        // Bltメソッド
        public void Blt(RenderTarget dest, Point destLocation, RenderTarget src) {
            Blt(dest, destLocation, src, Rectangle.Empty);
        }

        #endregion

        protected void ThrowIfDisposed() {
            if (IsDisposed)
                throw new ObjectDisposedException(null);
        }
    };
}
