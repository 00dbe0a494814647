/*
 * Stand-in for Windows' user32: the window calls the program declares in modEnumWindows
 * (EnumWindows, GetWindowText, IsWindowVisible, IsIconic, GetWindowRect), answered from the X
 * server over Xlib. A window handle is an X window id of a top-level window (a child of the
 * root). Build: gcc -shared -fPIC -o libuser32.so user32.c -lX11
 */
#include <X11/Xlib.h>
#include <X11/Xatom.h>
#include <stdint.h>
#include <string.h>

typedef struct { int left, top, right, bottom; } RECT;
typedef intptr_t HWND;
typedef int (*WNDENUMPROC)(int hwnd, int lparam);

static Display *display;

static int ignore_errors(Display *d, XErrorEvent *e) { return 0; }

static Display *connection(void)
{
    if (!display) {
        display = XOpenDisplay(NULL);
        XSetErrorHandler(ignore_errors);
    }
    return display;
}

/* XQueryTree lists the root's children bottom to top; EnumWindows goes top down. */
int EnumWindows(WNDENUMPROC callback, int lparam)
{
    Window root, parent, *children = NULL;
    unsigned int count, i;
    Display *d = connection();
    if (!d || !XQueryTree(d, DefaultRootWindow(d), &root, &parent, &children, &count))
        return 0;
    for (i = count; i > 0; i--)
        if (!callback((int)children[i - 1], lparam))
            break;
    if (children)
        XFree(children);
    return 1;
}

int GetWindowText(HWND hwnd, char *text, int max)
{
    char *name = NULL;
    Display *d = connection();
    if (max <= 0)
        return 0;
    text[0] = '\0';
    if (d && XFetchName(d, (Window)hwnd, &name) && name) {
        strncpy(text, name, max - 1);
        text[max - 1] = '\0';
        XFree(name);
    }
    return (int)strlen(text);
}

int IsWindowVisible(HWND hwnd)
{
    XWindowAttributes attributes;
    Display *d = connection();
    return d && XGetWindowAttributes(d, (Window)hwnd, &attributes) && attributes.map_state == IsViewable;
}

/* Iconic when the WM_STATE property says IconicState (3). */
int IsIconic(HWND hwnd)
{
    Atom wm_state, type;
    int format, iconic = 0;
    unsigned long items, after;
    unsigned char *data = NULL;
    Display *d = connection();
    if (!d)
        return 0;
    wm_state = XInternAtom(d, "WM_STATE", True);
    if (wm_state != None && XGetWindowProperty(d, (Window)hwnd, wm_state, 0, 2, False, wm_state,
                                               &type, &format, &items, &after, &data) == Success && data) {
        iconic = items > 0 && ((long *)data)[0] == 3;
        XFree(data);
    }
    return iconic;
}

int GetWindowRect(HWND hwnd, RECT *rect)
{
    XWindowAttributes attributes;
    Window child;
    int x, y;
    Display *d = connection();
    if (!d || !XGetWindowAttributes(d, (Window)hwnd, &attributes) ||
        !XTranslateCoordinates(d, (Window)hwnd, DefaultRootWindow(d), 0, 0, &x, &y, &child))
        return 0;
    rect->left = x;
    rect->top = y;
    rect->right = x + attributes.width;
    rect->bottom = y + attributes.height;
    return 1;
}
