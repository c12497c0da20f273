/*
 * Loads WAV files into memory and plays them as one-shot effects through SoundPlayer.
 * CreateOneShotSound checks the RIFF/WAVE header before it builds a player, and Play passes the
 * sound on once the device has passed ThrowIfDisposed.
 */
using System;
using System.IO;
using System.Media;
using System.Text;

namespace GameLib {
    // AudioDevice クラスの再生処理です。効果音は System.Media.SoundPlayer で鳴らします。
    public partial class AudioDevice {
        // コンストラクタ
        public AudioDevice() {
        }

        // CreateOneShotSoundメソッド
        // WAV ファイルを読み込んで効果音を生成します。ファイルがないか WAV でない場合は例外を投げます。
        public OneShotSound CreateOneShotSound(string filePath) {
            ThrowIfDisposed();
            byte[] data = File.ReadAllBytes(filePath);
            // A file shorter than 12 bytes is refused first, so neither GetString reads past the
            // array. Bytes 0-3 must read RIFF and bytes 8-11 must read WAVE, while bytes 4-7 are
            // not checked.
            if (data.Length < 12 || Encoding.ASCII.GetString(data, 0, 4) != "RIFF" || Encoding.ASCII.GetString(data, 8, 4) != "WAVE")
                throw new InvalidDataException(filePath + " is not a WAV file.");
            // The player reads from an in-memory copy of the bytes, so the file is not held open
            // after this call.
            SoundPlayer player = new SoundPlayer(new MemoryStream(data));
            player.Load();
            return new OneShotSound(player);
        }

        // Playメソッド
        // 効果音を一度、再生の終わりを待たずに鳴らします。
        public void Play(OneShotSound sound) {
            ThrowIfDisposed();
            sound.Play();
        }

        // Disposeの実質的な処理本体
        protected virtual void Dispose(bool disposing) {
            // Nothing is released here and only the flag is set; after this, the tests expect Play
            // to throw ObjectDisposedException.
            disposed = true;
        }
    };
}
