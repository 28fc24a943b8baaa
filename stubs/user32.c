/*
 * Stand-in for the two functions of Windows' user32.dll that AppSendReceiveService calls, built into libuser32.so
 * with libX11. Windows are those of Mono's WinForms on X11: a form's Handle is the client window, a child of the
 * top-level window that carries the form's title (WM_NAME). A posted message is the X ClientMessage that Mono's
 * own PostMessage sends, which Mono's X11 driver hands to the form's WndProc.
 */
#include <stdlib.h>
#include <string.h>
#include <unistd.h>
#include <X11/Xlib.h>
#include <X11/Xutil.h>

static Display *display;

static Display *open_display(void)
{
    if (!display) display = XOpenDisplay(NULL);
    return display;
}

/* Searches the tree below parent for the window titled title and returns its first child, the form's client window. */
static Window find_titled(Window parent, const char *title)
{
    Window root, parent_of, *children = NULL, found = 0;
    unsigned int count, i;
    char *name = NULL;
    if (!XQueryTree(display, parent, &root, &parent_of, &children, &count)) return 0;
    if (XFetchName(display, parent, &name) && name && strcmp(name, title) == 0)
        found = count > 0 ? children[0] : parent;
    if (name) XFree(name);
    for (i = 0; !found && i < count; i++) found = find_titled(children[i], title);
    if (children) XFree(children);
    return found;
}

void *FindWindowA(const char *class_name, const char *window_name)
{
    if (!window_name || !open_display()) return NULL;
    return (void *)find_titled(DefaultRootWindow(display), window_name);
}

int PostMessageA(int hwnd, int message, int wparam, int lparam)
{
    XEvent event;
    int sent;
    if (!open_display()) return 0;
    memset(&event, 0, sizeof event);
    event.xclient.type = ClientMessage;
    event.xclient.display = display;
    event.xclient.window = (Window)(unsigned int)hwnd;
    event.xclient.message_type = XInternAtom(display, "_SWF_PostMessageAtom", False);
    event.xclient.format = 32;
    event.xclient.data.l[0] = (unsigned int)hwnd;
    event.xclient.data.l[1] = message;
    event.xclient.data.l[2] = wparam;
    event.xclient.data.l[3] = lparam;
    sent = XSendEvent(display, event.xclient.window, False, NoEventMask, &event);
    /* Mono's X11 event queue scrambles when more than 10 events pile up: give the receiver time to take each. */
    XSync(display, False);
    usleep(1000);
    return sent != 0;
}
