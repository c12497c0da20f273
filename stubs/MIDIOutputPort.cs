// Stand-in for a MIDI output port (a device): no MIDI synthesizer can be had here.
// It offers one port with every feature, takes the song, holds it as playing until Stop, and makes no sound.
namespace GameLib {
    class MIDIOutputPort {
        byte[] song;

        public static MIDIOutputPort[] GetPorts() {
            return new MIDIOutputPort[] { new MIDIOutputPort() };
        }

        public MIDIPortFeatures Features {
            get {
                return MIDIPortFeatures.DLS | MIDIPortFeatures.Shareable | MIDIPortFeatures.SoftwareSynth
                    | MIDIPortFeatures.External | MIDIPortFeatures.Renderer;
            }
        }

        // times < 0 repeats until Stop; the song fades in over fade ms.
        public void Play(byte[] song, int times, int fade) {
            this.song = song;
        }

        public void Stop() {
            song = null;
        }

        public bool IsPlaying {
            get { return song != null; }
        }
    }
}
