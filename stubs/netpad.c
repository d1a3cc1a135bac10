/* Stand-in for the Network Notepad diagram editor: only its side of the window-message exchange
   with NNMonitor, one character a message and then a 0, sent the way the user32 stand-in sends.
     netpad "<diagram>" Hwnd:<handle>  makes a window, prints its handle, sends "hello <handle>"
                                       to <handle>, then prints each string it receives
     netpad                            makes a window, prints its handle and prints what it receives
     netpad send <handle> <text>       sends one string to a window and ends
   It ends when it receives "end". */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <X11/Xlib.h>

intptr_t SendMessageA(intptr_t hwnd, unsigned int msg, intptr_t wparam, intptr_t lparam);

static void send_string(intptr_t hwnd, const char *s)
{
    while (*s)
        SendMessageA(hwnd, 1024, 0, (unsigned char)*s++);
    SendMessageA(hwnd, 1024, 0, 0);
}

int main(int argc, char **argv)
{
    Display *dpy;
    Window w;
    Atom post;
    XEvent ev;
    intptr_t to = 0;
    char text[4096];
    size_t n = 0;
    int i;

    if (argc == 4 && strcmp(argv[1], "send") == 0) {
        send_string(strtol(argv[2], NULL, 10), argv[3]);
        return 0;
    }
    for (i = 1; i < argc; i++)
        if (strncasecmp(argv[i], "Hwnd:", 5) == 0)
            to = strtol(argv[i] + 5, NULL, 10);
    if (!(dpy = XOpenDisplay(NULL))) {
        fprintf(stderr, "netpad: no X display\n");
        return 1;
    }
    w = XCreateSimpleWindow(dpy, DefaultRootWindow(dpy), 0, 0, 1, 1, 0, 0, 0);
    post = XInternAtom(dpy, "_SWF_PostMessageAtom", False);
    XSync(dpy, False);
    printf("%lu\n", (unsigned long)w);
    fflush(stdout);
    if (to) {
        snprintf(text, sizeof text, "hello %lu", (unsigned long)w);
        send_string(to, text);
    }
    for (;;) {
        XNextEvent(dpy, &ev);
        if (ev.type != ClientMessage || ev.xclient.message_type != post || ev.xclient.data.l[1] != 1024)
            continue;
        if (ev.xclient.data.l[3] != 0) {
            if (n < sizeof text - 1)
                text[n++] = (char)ev.xclient.data.l[3];
            continue;
        }
        text[n] = 0;
        n = 0;
        printf("%s\n", text);
        fflush(stdout);
        if (strcmp(text, "end") == 0)
            return 0;
    }
}
