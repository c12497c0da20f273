/*
 * Marks an audio object as disposed; the flag is set whether disposing is true or false.
 */
namespace GameLib {
    public abstract partial class AudioObject {
        // Disposeの実質的な処理本体
        // 派生クラスは再生するものを解放してから、これを呼び出します。
        protected virtual void Dispose(bool disposing) {
            disposed = true;
        }
    };
}
