/* Stand-in for user32.dll's GetAsyncKeyState, built as libuser32.so, which Mono loads for "user32.dll".
 * It reads the real key state from the X server with XQueryKeymap, for the keys the game reads:
 * the arrows, Enter and Space. Any other key reads as up. */
#include <X11/Xlib.h>
#include <X11/keysym.h>

static Display *display;

short GetAsyncKeyState(int vKey)
{
    KeySym sym;
    char keys[32];
    KeyCode code;

    switch (vKey) {
    case 0x0D: sym = XK_Return; break;
    case 0x20: sym = XK_space; break;
    case 0x25: sym = XK_Left; break;
    case 0x26: sym = XK_Up; break;
    case 0x27: sym = XK_Right; break;
    case 0x28: sym = XK_Down; break;
    default: return 0;
    }
    if (display == NULL && (display = XOpenDisplay(NULL)) == NULL)
        return 0;
    code = XKeysymToKeycode(display, sym);
    XQueryKeymap(display, keys);
    return (keys[code / 8] & (1 << (code % 8))) ? (short)0x8000 : 0;
}
