/*
 * Base for playable sounds that wraps a DirectMusic segment and audio path. They arrive as raw
 * IntPtr handles, are cast to typed pointers once in the constructor, and are handed back as
 * IntPtr by internal getters that throw ObjectDisposedException after Dispose.
 */
using System;

namespace GameLib {
    // AudioObject クラスは、再生可能なオブジェクトを表現する抽象クラスです。
    // このクラスは、OneShotSound および BackgroundMusic の親クラスです。
    public abstract partial class AudioObject : IDisposable {
        // Dispose メソッドが呼ばれたかどうかを示すフラグ
        bool disposed = false;
        unsafe IDirectMusicSegment8* dmSegment;
        unsafe IDirectMusicAudioPath* dmAudioPath;

        #region 公開プロパティ

        // IsDisposedプロパティ
        // 破棄済みかどうかを示します。
        public bool IsDisposed {
            get { return disposed; }
        }

        #endregion

        // 破棄処理
        public void Dispose() {
            if (!this.IsDisposed) {
                Dispose(false);
                GC.SuppressFinalize(this);
            }
        }

        #region 内部メソッド

        // コンストラクタ
        internal unsafe AudioObject(IntPtr dmSegment, IntPtr dmAudioPath) {
            this.dmSegment = (IDirectMusicSegment8*)dmSegment.ToPointer();
            this.dmAudioPath = (IDirectMusicAudioPath*)dmAudioPath.ToPointer();
        }

        // IDirectMusicSegment8インターフェイスを取得します。
        internal unsafe IntPtr GetSegment() {
            // Checked first, so a disposed object never hands out its segment pointer.
            ThrowIfDisposed();
            return new IntPtr(dmSegment);
        }

        // IDirectMusicAudioPathインターフェイスを取得します。
        internal unsafe IntPtr GetAudioPath() {
            ThrowIfDisposed();
            return new IntPtr(dmAudioPath);
        }

        #endregion

        protected void ThrowIfDisposed() {
            if (IsDisposed)
                throw new ObjectDisposedException(null);
        }
    };
}
