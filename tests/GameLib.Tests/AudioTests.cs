/*
 * xUnit tests for AudioDevice and MIDIDevice. They write generated WAV and MIDI bytes to temporary
 * files and drive the devices through their public methods. They cover playback, the exceptions
 * for missing and malformed files, and ObjectDisposedException after Dispose.
 */
using System;
using System.IO;
using GameLib;
using Xunit;

public class AudioTests {
    static string TempFile(byte[] content) {
        // GetTempFileName creates an empty file with a unique name, and WriteAllBytes then
        // overwrites it.
        string path = Path.GetTempFileName();
        File.WriteAllBytes(path, content);
        return path;
    }

    static byte[] Wave() {
        MemoryStream stream = new MemoryStream();
        BinaryWriter w = new BinaryWriter(stream);
        // Writing a char array puts out one byte per ASCII character, which gives the 4-byte tags.
        // The RIFF size of 36 + 8 = 44 counts every byte after its own 8-byte header.
        w.Write("RIFF".ToCharArray()); w.Write(36 + 8); w.Write("WAVEfmt ".ToCharArray());
        // The fmt chunk is 16 bytes and describes PCM, mono, 8000 Hz, 8000 bytes per second,
        // 1-byte frames and 8 bits per sample.
        w.Write(16); w.Write((short)1); w.Write((short)1); w.Write(8000); w.Write(8000); w.Write((short)1); w.Write((short)8);
        w.Write("data".ToCharArray()); w.Write(8); w.Write(new byte[] { 128, 128, 128, 128, 128, 128, 128, 128 });
        return stream.ToArray();
    }

    // A Standard MIDI File of one track whose chunk declares trackLength bytes.
    static byte[] Midi(int trackLength) {
        // The header declares length 6, format 0, one track and 96 ticks per quarter note. The
        // 4-byte track is a delta time of 0 followed by the end-of-track event FF 2F 00, so
        // trackLength 4 fits exactly and 5 overruns by one byte.
        return new byte[] { (byte)'M', (byte)'T', (byte)'h', (byte)'d', 0, 0, 0, 6, 0, 0, 0, 1, 0, 96,
            (byte)'M', (byte)'T', (byte)'r', (byte)'k', 0, 0, 0, (byte)trackLength, 0, 0xFF, 0x2F, 0 };
    }

    [Fact]
    public void OneShotSound_PlaysAWaveFile_AndAMissingOrNonWaveFileThrows() {
        AudioDevice device = new AudioDevice();
        OneShotSound sound = device.CreateOneShotSound(TempFile(Wave()));
        device.Play(sound);
        sound.Dispose();
        // File.ReadAllBytes throws FileNotFoundException before any header check runs.
        Assert.Throws<FileNotFoundException>(() => device.CreateOneShotSound(Path.Combine(Path.GetTempPath(), "missing.wav")));
        // Three bytes fail the 12-byte minimum, which gives InvalidDataException.
        Assert.Throws<InvalidDataException>(() => device.CreateOneShotSound(TempFile(new byte[] { 1, 2, 3 })));
        device.Dispose();
        // The device's disposed check runs before the sound is used, so the device exception comes
        // first even though the sound was disposed above.
        Assert.Throws<ObjectDisposedException>(() => device.Play(sound));
    }

    [Fact]
    public void MIDIDevice_PlaysASongUntilStopped() {
        MIDIDevice device = new MIDIDevice();
        // GetPorts offers a port that has every feature flag, so this request is met.
        device.SetupPort(MIDIPortFeatures.Renderer);
        Assert.False(device.IsPlaying());
        // A times value of -1 repeats until Stop, so the device must report playing until Stop is
        // called.
        device.Play(TempFile(Midi(4)), -1, 1000);
        Assert.True(device.IsPlaying());
        device.Stop();
        Assert.False(device.IsPlaying());
        device.Dispose();
        Assert.Throws<ObjectDisposedException>(() => device.IsPlaying());
    }

    [Fact]
    public void MIDIDevice_RefusesAMissingOrBrokenFile() {
        MIDIDevice device = new MIDIDevice();
        device.SetupPort(MIDIPortFeatures.Renderer | MIDIPortFeatures.SoftwareSynth);
        Assert.Throws<FileNotFoundException>(() => device.Play(Path.Combine(Path.GetTempPath(), "missing.mid"), 1, 0));
        // A WAV file fails at its first chunk, whose type is RIFF rather than MThd.
        Assert.Throws<InvalidDataException>(() => device.Play(TempFile(Wave()), 1, 0));
        Assert.Throws<InvalidDataException>(() => device.Play(TempFile(Midi(5)), 1, 0));
        // Both failures throw before port.Play is reached, so nothing is playing.
        Assert.False(device.IsPlaying());
    }
}
