using System;

namespace GameLib {
    // OneShotSoundクラスは、短い効果音を表現するクラスです。
    public class OneShotSound : AudioObject {
        /// <summary>
        /// Passes the segment and audio path straight to AudioObject, which takes ownership of
        /// them.
        /// </summary>
        internal OneShotSound(IntPtr dmSegment, IntPtr dmAudioPath)
            : base(dmSegment, dmAudioPath) {
        }
    };
}
