/*
 * Holds the DirectMusic performance and loader pointers for the audio device, plus a flag that
 * makes later use fail with ObjectDisposedException.
 */
using System;

namespace GameLib {
    // AudioDevice クラスは、音響装置を表現するクラスです。
    public partial class AudioDevice {
        // Dispose メソッドが呼ばれたかどうかを示すフラグ
        bool disposed = false;

        unsafe IDirectMusicPerformance8* dmPerformance;     // DirectMusic Performance オブジェクトへのポインタ
        unsafe IDirectMusicLoader8* dmLoader;               // DirectMusic Loader オブジェクトへのポインタ

        public void Dispose() {
            if (!IsDisposed) {
                Dispose(false);
                GC.SuppressFinalize(this);
            }
        }

        #region 公開プロパティ

        // IsDisposedプロパティ
        // 破棄済みかどうかを示します。
        public bool IsDisposed {
            get { return disposed; }
        }

        #endregion

        /// <summary>
        /// Throws once the disposed flag is set, so a caller gets a managed exception instead of
        /// reaching a released COM pointer.
        /// </summary>
        protected void ThrowIfDisposed() {
            if (IsDisposed)
                throw new ObjectDisposedException(null);
        }
    };
}
