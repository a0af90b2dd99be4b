/* Stand-in for the Windows library user32 (not to be had here): the window, menu and cursor
   functions that the add-in calls, over a small window system of its own. Windows are those
   the host (the Excel stand-in) announces with StandInWindow; a window procedure set with
   SetWindowLong gets the messages that SendMessage sends; a popup menu returns the entry that
   the user chose in the host (environment variable EXCEL_MENU_CHOICE, the captions from the
   top menu down, joined by "/"). Handles and procedure handles are small integers, as the
   add-in passes them in 32 bits. Built into libuser32.so; Mono maps "user32" to it. */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

#define GWL_WNDPROC (-4)
#define MF_POPUP 0x10
#define WM_LBUTTONDOWN 0x201
#define WM_LBUTTONUP 0x202

/* the add-in's SubClassProcDelegate */
typedef int (*WNDPROC)(int hwnd, int msg, int wparam, int lparam);

struct window { int hwnd, parent, proc; char *cls, *text; };
struct item { int flags, id; char *text; };
struct menu { int count; struct item *items; };
struct point { int x, y; };

static struct window *windows;
static int window_count, next_hwnd = 0x10;
static WNDPROC *procs;
static int proc_count;
static struct menu *menus;
static int menu_count;
static int button_down, cursor;

static void *grow(void *array, int count, size_t size)
{
    return realloc(array, (count + 1) * size);
}

static struct window *window_of(int hwnd)
{
    for (int i = 0; i < window_count; i++)
        if (windows[i].hwnd == hwnd) return &windows[i];
    return NULL;
}

static struct menu *menu_of(int hmenu)
{
    return hmenu > 0 && hmenu <= menu_count ? &menus[hmenu - 1] : NULL;
}

/* For the host: announces a window that it made (hwnd), or makes a new one (hwnd 0, the
   handle returned), with its parent (0 for a top-level window), class and title. */
int StandInWindow(int hwnd, int parent, const char *cls, const char *text)
{
    windows = grow(windows, window_count, sizeof *windows);
    struct window *w = &windows[window_count++];
    w->hwnd = hwnd ? hwnd : next_hwnd++;
    w->parent = parent;
    w->proc = 0;
    w->cls = strdup(cls);
    w->text = strdup(text ? text : "");
    return w->hwnd;
}

int SetWindowTextA(int hwnd, const char *text)
{
    struct window *w = window_of(hwnd);
    if (!w) return 0;
    free(w->text);
    w->text = strdup(text ? text : "");
    return 1;
}

/* The children of parent (0: the top-level windows) after child, by class and title (NULL
   matches any). */
int FindWindowExA(int parent, int after, const char *cls, const char *text)
{
    int i = 0;
    if (after) {
        while (i < window_count && windows[i].hwnd != after) i++;
        i++;
    }
    for (; i < window_count; i++)
        if (windows[i].parent == parent && (!cls || !strcasecmp(cls, windows[i].cls)) &&
            (!text || !strcasecmp(text, windows[i].text)))
            return windows[i].hwnd;
    return 0;
}

int FindWindowA(const char *cls, const char *text)
{
    return FindWindowExA(0, 0, cls, text);
}

/* A procedure is kept under a handle (1, 2, ...) that fits the add-in's 32-bit Integer; a
   value up to the last handle is a handle given back, a larger one a procedure. */
static int procedure_handle(intptr_t value)
{
    if ((uint32_t)value <= (uint32_t)proc_count) return (int)(uint32_t)value;
    for (int i = 0; i < proc_count; i++)
        if (procs[i] == (WNDPROC)value) return i + 1;
    procs = grow(procs, proc_count, sizeof *procs);
    procs[proc_count++] = (WNDPROC)value;
    return proc_count;
}

static int set_window_long(int hwnd, int index, intptr_t value)
{
    struct window *w = window_of(hwnd);
    if (!w || index != GWL_WNDPROC) return 0;
    int previous = w->proc;
    w->proc = procedure_handle(value);
    if (getenv("USER32_DEBUG")) fprintf(stderr, "setwindowlong %d -> %d (was %d)\n", hwnd, w->proc, previous);
    return previous;
}

int SetWindowLongA(int hwnd, int index, intptr_t value) { return set_window_long(hwnd, index, value); }
int SetWindowLongW(int hwnd, int index, intptr_t value) { return set_window_long(hwnd, index, value); }

/* The window's own procedure is the host's, which handles nothing here: 0, as DefWindowProc
   answers the mouse messages. */
int CallWindowProcA(int proc, int hwnd, int msg, int wparam, int lparam)
{
    return proc > 0 && proc <= proc_count ? procs[proc - 1](hwnd, msg, wparam, lparam) : 0;
}

int SendMessageA(int hwnd, int msg, int wparam, int lparam)
{
    struct window *w = window_of(hwnd);
    if (msg == WM_LBUTTONDOWN) button_down = 1;
    if (msg == WM_LBUTTONUP) button_down = 0;
    if (getenv("USER32_DEBUG")) fprintf(stderr, "send %d msg %x to proc %d\n", hwnd, msg, w ? w->proc : -1);
    return w ? CallWindowProcA(w->proc, hwnd, msg, wparam, lparam) : 0;
}

/* A drag follows when the button is still down: the host sends the moves after this call. */
int DragDetect(int hwnd, struct point pt)
{
    return button_down;
}

/* The host's pointer leaves no window during a drag, so no WM_MOUSELEAVE is ever due. */
int TrackMouseEvent(void *event)
{
    return 1;
}

int SetCursor(int handle)
{
    int previous = cursor;
    cursor = handle;
    return previous;
}

int CreatePopupMenu(void)
{
    menus = grow(menus, menu_count, sizeof *menus);
    menus[menu_count].count = 0;
    menus[menu_count].items = NULL;
    return ++menu_count;
}

/* id is the entry's command id, or with MF_POPUP the handle of its submenu. */
int AppendMenuA(int hmenu, int flags, int id, const char *text)
{
    struct menu *m = menu_of(hmenu);
    if (!m) return 0;
    m->items = grow(m->items, m->count, sizeof *m->items);
    m->items[m->count].flags = flags;
    m->items[m->count].id = id;
    m->items[m->count++].text = strdup(text ? text : "");
    return 1;
}

/* The length of the choice's part that the caption names (its "&" and case do not matter),
   0 when it does not. */
static size_t caption_length(const char *caption, const char *choice)
{
    size_t n = 0;
    for (; *caption; caption++) {
        if (*caption == '&') continue;
        if (tolower((unsigned char)*caption) != tolower((unsigned char)choice[n])) return 0;
        n++;
    }
    return n;
}

static int chosen_id(int hmenu, const char *choice)
{
    struct menu *m = menu_of(hmenu);
    for (int i = 0; m && i < m->count; i++) {
        struct item *e = &m->items[i];
        size_t n = caption_length(e->text, choice);
        if (!n) continue;
        if (!choice[n] && !(e->flags & MF_POPUP)) return e->id;
        if (choice[n] == '/' && (e->flags & MF_POPUP)) {
            int id = chosen_id(e->id, choice + n + 1);
            if (id) return id;
        }
    }
    return 0;
}

/* The host's listener for the menus shown: it gets each popup menu as one line. */
static void (*menu_listener)(const char *line);

void StandInMenuListener(void (*listener)(const char *line))
{
    menu_listener = listener;
}

/* The entries as the screen shows them, "|" between them, a submenu's in brackets after its caption. */
static void describe(FILE *f, int hmenu)
{
    struct menu *m = menu_of(hmenu);
    for (int i = 0; m && i < m->count; i++) {
        fprintf(f, "%s%s", i ? " | " : "", m->items[i].text);
        if (!(m->items[i].flags & MF_POPUP)) continue;
        fputs(" [", f);
        describe(f, m->items[i].id);
        fputs("]", f);
    }
}

/* The add-in asks for TPM_RETURNCMD: the id of the entry chosen, 0 when the menu is dismissed.
   The choice holds for this menu only. */
int TrackPopupMenu(int hmenu, int flags, int x, int y, int reserved, int hwnd, int rect)
{
    char *line = NULL;
    size_t size = 0;
    FILE *f = open_memstream(&line, &size);
    describe(f, hmenu);
    fclose(f);
    if (menu_listener) menu_listener(line); else fprintf(stderr, "menu: %s\n", line);
    free(line);
    const char *choice = getenv("EXCEL_MENU_CHOICE");
    int id = choice ? chosen_id(hmenu, choice) : 0;
    unsetenv("EXCEL_MENU_CHOICE");
    return id;
}
