/*
 * Represents a short sound effect backed either by a DirectMusic segment and audio path, or by a
 * SoundPlayer whose Play starts playback without blocking.
 */
using System;
using System.Media;

namespace GameLib {
    // OneShotSoundクラスは、短い効果音を表現するクラスです。
    public class OneShotSound : AudioObject {
        internal OneShotSound(IntPtr dmSegment, IntPtr dmAudioPath)
            : base(dmSegment, dmAudioPath) {
        }

        SoundPlayer player;     // 再生する音

        internal OneShotSound(SoundPlayer player)
            : base(IntPtr.Zero, IntPtr.Zero) {
            this.player = player;
        }

        // 再生の終わりを待たずに一度鳴らします。
        internal void Play() {
            ThrowIfDisposed();
            player.Play();
        }

        /// <summary>
        /// Disposes the player before the base marks the object disposed.
        /// </summary>
        protected override void Dispose(bool disposing) {
            player.Dispose();
            base.Dispose(disposing);
        }
    };
}
