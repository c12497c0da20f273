/*
 * Plays Standard MIDI Files through an output port that SetupPort picks, so SetupPort must run
 * before Play, Stop or IsPlaying, which all use port. Play reads the whole file and steps over its
 * chunk headers with ReadChunkLength before it passes the bytes to the port. Dispose stops the
 * port and drops it.
 */
using System;
using System.IO;
using System.Text;

namespace GameLib {
    // MIDIDevice クラスの再生処理です。曲は MIDI 出力ポートに渡して鳴らします。
    public partial class MIDIDevice {
        MIDIOutputPort port = null;     // 開いている MIDI 出力ポート

        // コンストラクタ
        public MIDIDevice() {
        }

        // SetupPortメソッド
        // 要求した機能をすべて備える MIDI 出力ポートを開きます。そのようなポートがない場合は例外を投げます。
        public void SetupPort(MIDIPortFeatures features) {
            ThrowIfDisposed();
            // The first port whose features include every requested flag is chosen; a request of
            // no flags matches the first port.
            foreach (MIDIOutputPort candidate in MIDIOutputPort.GetPorts()) {
                if ((candidate.Features & features) == features) {
                    port = candidate;
                    return;
                }
            }
            throw new NotSupportedException("No MIDI port offers " + features + ".");
        }

        // Playメソッド
        // Standard MIDI File を読み込んで times 回再生します (負の値は Stop まで繰り返し)。
        // 曲は fade ミリ秒かけてフェードインします。ファイルがないか壊れている場合は例外を投げます。
        public void Play(string filePath, int times, int fade) {
            ThrowIfDisposed();
            byte[] song = File.ReadAllBytes(filePath);
            // ヘッダ チャンク "MThd" の後に、ヘッダが示す数の "MTrk" チャンクが続きます。
            int position = 8 + ReadChunkLength(song, 0, "MThd", filePath);
            // Bytes 10-11 hold the big-endian track count. A header shorter than 6 bytes sets
            // tracks to -1, and the check below then refuses the file.
            int tracks = position < 14 ? -1 : song[10] << 8 | song[11];
            for (int i = 0; i < tracks; i++)
                position += 8 + ReadChunkLength(song, position, "MTrk", filePath);
            // Extra bytes after the last track are accepted; the file is refused only when a chunk
            // runs past the end.
            if (tracks < 1 || position > song.Length)
                throw new InvalidDataException(filePath + " is not a Standard MIDI File.");
            port.Play(song, times, fade);
        }

        // Stopメソッド
        // 再生を止めます。
        public void Stop() {
            ThrowIfDisposed();
            port.Stop();
        }

        // IsPlayingメソッド
        // 再生中かどうかを返します。
        public bool IsPlaying() {
            ThrowIfDisposed();
            return port.IsPlaying;
        }

        // Disposeの実質的な処理本体
        protected virtual void Dispose(bool disposing) {
            // port stays null if SetupPort never ran, and this check lets Dispose still complete
            // in that case.
            if (port != null) {
                port.Stop();
                port = null;
            }
            disposed = true;
        }

        // position にある種類 type のチャンクの長さを返します。
        static int ReadChunkLength(byte[] song, int position, string type, string filePath) {
            // The check keeps the 4-byte type and the 4 length bytes inside the array.
            if (position + 8 > song.Length || Encoding.ASCII.GetString(song, position, 4) != type)
                throw new InvalidDataException(filePath + " is not a Standard MIDI File.");
            // The length is big-endian, so bytes 0,0,0,6 give 6.
            return song[position + 4] << 24 | song[position + 5] << 16 | song[position + 6] << 8 | song[position + 7];
        }
    };
}
