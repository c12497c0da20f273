using System;

namespace GameLib {
    // MIDIPortFeatures 列挙型
    // MIDIポートの機能を表します。
    [Flags]
    public enum MIDIPortFeatures {
        // DLS
        // ポートは DLS 出力機能を備えています。
        DLS = 0x08,

        // Shareable
        // ポートは共有可能です。
        Shareable = 0x04,

        // SoftwareSynth
        // ポートはソフトウェア シンセサイザです。
        SoftwareSynth = 0x02,

        // External
        // ポートは外部 MIDI ポートです。
        External = 0x01,

        // Renderer
        // ポートは音を鳴らすことができます。
        Renderer = 0x10,
    }

    public partial class MIDIDevice {
        // PPQ 定数
        // MIDI ファイルの分解能
        public const int PPQ = 768;

        // Dispose メソッドが呼ばれたかどうかを示すフラグ
        bool disposed = false;

        /// <summary>
        /// These five pointers are owned by the device and are released by Dispose(bool).
        /// </summary>
        unsafe IDirectMusic8* directMusic;                                      // DirectMusic オブジェクトへのポインタ
        unsafe IDirectMusicPerformance8* dmPerformance;                         // DirectMusic Performance オブジェクトへのポインタ
        unsafe IDirectMusicLoader8* dmLoader;                                   // DirectMusic Loader オブジェクトへのポインタ
        unsafe IDirectMusicPort* dmPort;                                        // MIDI ポート
        unsafe IDirectMusicSegment8* dmSegment;                                 // DirectMusic Segment オブジェクトへのポインタ

        /// <summary>
        /// This class does not declare IDisposable, so a using block cannot be used on it; call
        /// Dispose directly.
        /// </summary>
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

        protected void ThrowIfDisposed() {
            if (IsDisposed)
                throw new ObjectDisposedException(null);
        }
    };
}
