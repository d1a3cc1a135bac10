/* Stand-in for Windows' user32.dll, for NNMonitor under Mono on X11 (Mono's own SendMessageA only
   prints). SendMessageA hands the message to the target window through the X server, as a
   ClientMessage with Mono's _SWF_PostMessageAtom, which Mono's WinForms passes to that window's
   WndProc. It does not wait for the message to be handled and returns 0. */
#include <stdint.h>
#include <X11/Xlib.h>

static Display *dpy;

static int ignore_error(Display *d, XErrorEvent *e) { return 0; }

intptr_t SendMessageA(intptr_t hwnd, unsigned int msg, intptr_t wparam, intptr_t lparam)
{
    XEvent ev = {0};
    XErrorHandler old;
    if (!dpy && !(dpy = XOpenDisplay(NULL)))
        return 0;
    ev.xclient.type = ClientMessage;
    ev.xclient.window = (Window)hwnd;
    ev.xclient.message_type = XInternAtom(dpy, "_SWF_PostMessageAtom", False);
    ev.xclient.format = 32;
    ev.xclient.data.l[0] = hwnd;
    ev.xclient.data.l[1] = msg;
    ev.xclient.data.l[2] = wparam;
    ev.xclient.data.l[3] = lparam;
    /* a window that is gone gives BadWindow, which must not end the sender */
    old = XSetErrorHandler(ignore_error);
    XSendEvent(dpy, (Window)hwnd, False, NoEventMask, &ev);
    XSync(dpy, False);
    XSetErrorHandler(old);
    return 0;
}
