/*
 * Represents looping background music on top of AudioObject's segment and audio path. The
 * one-argument SetLoopPoints passes 0 as the second loop point.
 */
using System;

namespace GameLib {
    // BackgroundMusic クラスは、ループ再生可能な BGMを表現するクラスです。
    public partial class BackgroundMusic : AudioObject {
        // PPQ 定数
        // MIDI ファイルの分解能
        public const int PPQ = 768;

        public void SetLoopPoints(int start) {
            SetLoopPoints(start, 0);
        }

        internal BackgroundMusic(IntPtr dmSegment, IntPtr dmAudioPath)
            : base(dmSegment, dmAudioPath) {
        }
    };
}
