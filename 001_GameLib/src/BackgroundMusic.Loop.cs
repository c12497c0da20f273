/*
 * Keeps the loop range of a background music piece; SetLoopPoints only stores the two values and
 * does not check their range.
 */
namespace GameLib {
    public partial class BackgroundMusic {
        int loopStart = 0;      // ループの開始位置
        int loopEnd = 0;        // ループの終了位置 (0 は曲の終わり)

        // SetLoopPointsメソッド
        // ループの開始位置と終了位置を設定します。end が 0 の場合は曲の終わりまでをループします。
        public void SetLoopPoints(int start, int end) {
            ThrowIfDisposed();
            loopStart = start;
            loopEnd = end;
        }
    };
}
