/*
 * Polls key state through the Win32 GetAsyncKeyState call and reports a key as down only while the
 * target form is the active form. A 256-bit array records, for each key code, whether the last
 * IsDown call for that key saw it down. This lets IsDown report a fresh press only once.
 */
using System.Windows.Forms;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;

static class NativeMethods {
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe int CoCreateInstance(_GUID* rclsid, IUnknown* pUnkOuter, uint dwClsContext, _GUID* riid, void** ppv);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe int DirectDrawCreateEx(_GUID* lpGuid, void** lplpDD, _GUID* iid, IUnknown* pUnkOuter);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe void* memset(void* dest, int c, uint count);

    [DllImport("user32.dll")]
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern short GetAsyncKeyState(int vKey);
}

namespace GameLib {
    // KeyboardDevice クラスは、キーボードデバイスを使った入力を処理するクラスです。
    public class KeyboardDevice {
        Form target;                // 入力対象とするウィンドウ
        BitArray prevKeyState;      // 前回の入力状態

        public KeyboardDevice() {
            // 初期化
            this.target = null;
            // One bit per key code, all starting false, so the first press after construction
            // counts as new.
            prevKeyState = new BitArray(256);
        }

        // SetInputTargetメソッド
        // 入力対象とするウィンドウを設定します。
        public void SetInputTarget(Form target) {
            this.target = target;
        }

        // IsDownメソッド
        // 指定したキーが押されているかどうかを判定します。
        // newly が false の場合は、常に押されているかどうかを判定します。
        // newly が true の場合は、キーが押されていて、かつ前回の呼び出し時に
        // 押されていなかった場合にのみ true を返します。
        public bool IsDown(Keys key, bool newly) {
            // The high bit 0x8000 of GetAsyncKeyState's result is set while the key is currently
            // held.
            if (target != null
                && target == Form.ActiveForm         // 入力対象ウィンドウがアクティブな場合のみ
                && (NativeMethods.GetAsyncKeyState((int)key) & 0x8000) != 0
            ) {
                // Example with newly true: if the key is held on calls 1 and 2, they return true
                // then false. Releasing it on call 3 clears the bit, so holding it again on call 4
                // returns true.
                if (newly && prevKeyState[(int)key]) {
                    prevKeyState[(int)key] = true;
                    return false;
                }
                else {
                    prevKeyState[(int)key] = true;
                    return true;
                }
            }
            else {
                prevKeyState[(int)key] = false;
                return false;
            }
        }

        // IsDownメソッド
        // IsDown(key, false)と同じです。
        public bool IsDown(Keys key) {
            return IsDown(key, false);
        }
    }
}
