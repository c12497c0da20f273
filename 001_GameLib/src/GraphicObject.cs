/*
 * Base for drawable surfaces. It keeps a DirectDraw surface pointer with its size, plus a 32-bit
 * ARGB Bitmap of the same pixels, and disposes both together. The size and surface accessors throw
 * ObjectDisposedException once the object is disposed.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;

namespace GameLib {
    // GraphicObject クラスは、描画可能なオブジェクトを表現する抽象クラスです。
    // このクラスは、Texture および RenderTarget の親クラスです。
    public abstract class GraphicObject : IDisposable {
        // Dispose メソッドが呼ばれたかどうかを示すフラグ
        bool disposed = false;

        // DirectDraw サーフェスへのポインタ
        unsafe IDirectDrawSurface7* ddSurface;

        // サーフェスのサイズ
        Size surfaceSize;

        // サーフェスの画素 (32 ビット ARGB)。このオブジェクトと共に破棄されます。
        internal Bitmap bitmap;

        #region 公開プロパティ

        // IsDisposedプロパティ
        // 破棄済みかどうかを示します。
        public bool IsDisposed {
            get { return disposed; }
        }

        #endregion

        #region Dispose

        // Disposeの実質的な処理本体
        protected virtual unsafe void Dispose(bool disposing) {
            // 管理ポインタを解放
            if (this.ddSurface != null) {
                // The pointer is set to null after Release, so a second call does not release the
                // surface again.
                Marshal.Release(new IntPtr(ddSurface));
                ddSurface = null;
            }
            // The constructor does not set bitmap, so it may still be null here and is checked
            // before disposing.
            if (bitmap != null)
                bitmap.Dispose();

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

        public Size GetSize() {
            ThrowIfDisposed();
            return surfaceSize;
        }

        #region 内部メソッド

        // コンストラクタ
        internal unsafe GraphicObject(IntPtr ddSurface, Size surfaceSize) {
            // The pointer is adopted as is. The size is stored separately and returned by GetSize
            // rather than queried from the surface.
            this.ddSurface = (IDirectDrawSurface7*)ddSurface.ToPointer();
            this.surfaceSize = surfaceSize;
        }

        // DirectDrawサーフェスのインターフェイスを取得します。
        internal unsafe IntPtr GetDDSurface() {
            ThrowIfDisposed();
            return new IntPtr(ddSurface);
        }

        #endregion

        protected void ThrowIfDisposed() {
            if (IsDisposed)
                throw new ObjectDisposedException(null);
        }
    };
}
