/*
 * Stand-in for the Windows API (user32, gdi32, shell32, comctl32) under Mono on Linux.
 * Not Windows: it exports only the functions that Meltevex calls, with their declared names,
 * and hands window work on to Mono's own Windows Forms through the embedding API.
 * SHAppBarMessage keeps its own table of application bars. Built four times, once per DLL name.
 */
#include <stdint.h>
#include <string.h>
#include <mono/jit/jit.h>
#include <mono/metadata/appdomain.h>
#include <mono/metadata/assembly.h>
#include <mono/metadata/debug-helpers.h>
#include <mono/metadata/image.h>
#include <mono/metadata/object.h>

typedef struct { int left, top, right, bottom; } RECT;
typedef struct { int x, y, width, height; } BOUNDS; /* System.Drawing.Rectangle */
typedef struct { int cbSize, hWnd, uCallbackMessage, uEdge; RECT rc; int lParam; } APPBARDATA;

static MonoObject *invoke(const char *desc_text, MonoObject *obj, void **args)
{
    MonoImage *image = mono_image_loaded("System.Windows.Forms");
    MonoMethodDesc *desc = mono_method_desc_new(desc_text, 1);
    MonoMethod *method = mono_method_desc_search_in_image(desc, image);
    MonoObject *exc = NULL;
    mono_method_desc_free(desc);
    if (method == NULL) return NULL;
    if (obj != NULL) method = mono_object_get_virtual_method(obj, method);
    return mono_runtime_invoke(method, obj, args, &exc);
}

static MonoObject *control_from_handle(int hwnd)
{
    intptr_t handle = hwnd;
    void *args[1] = { &handle };
    return invoke("System.Windows.Forms.Control:FromHandle(intptr)", NULL, args);
}

static void set_bool(MonoObject *ctl, const char *desc_text, int value)
{
    MonoBoolean flag = value != 0;
    void *args[1] = { &flag };
    invoke(desc_text, ctl, args);
}

static void set_window_state(MonoObject *form, int state)
{
    void *args[1] = { &state };
    invoke("System.Windows.Forms.Form:set_WindowState(System.Windows.Forms.FormWindowState)", form, args);
}

/* SWP_NOSIZE 1, SWP_NOMOVE 2, SWP_NOZORDER 4; HWND_TOP 0, HWND_BOTTOM 1, HWND_TOPMOST -1, HWND_NOTOPMOST -2 */
static int place_window(int hwnd, int after, int x, int y, int cx, int cy, int flags)
{
    MonoObject *ctl = control_from_handle(hwnd);
    int specified = ((flags & 2) ? 0 : 3) | ((flags & 1) ? 0 : 12);
    if (ctl == NULL) return 0;
    if (specified != 0) {
        void *args[5] = { &x, &y, &cx, &cy, &specified };
        invoke("System.Windows.Forms.Control:SetBounds(int,int,int,int,System.Windows.Forms.BoundsSpecified)", ctl, args);
    }
    if (!(flags & 4)) {
        if (after == -1 || after == -2)
            set_bool(ctl, "System.Windows.Forms.Form:set_TopMost(bool)", after == -1);
        else if (after == 1)
            invoke("System.Windows.Forms.Control:SendToBack()", ctl, NULL);
        else
            invoke("System.Windows.Forms.Control:BringToFront()", ctl, NULL);
    }
    return 1;
}

int SetWindowPos(int hwnd, int after, int x, int y, int cx, int cy, int flags)
{
    return place_window(hwnd, after, x, y, cx, cy, flags);
}

/* A batch is a slot of this table; its handle is the slot number plus one. */
#define MAX_BATCHES 8
#define MAX_MOVES 64
typedef struct { int hwnd, after, x, y, cx, cy, flags; } MOVE;
static struct { int used, count; MOVE moves[MAX_MOVES]; } batches[MAX_BATCHES];

int BeginDeferWindowPos(int count)
{
    for (int i = 0; i < MAX_BATCHES; i++)
        if (!batches[i].used) {
            batches[i].used = 1;
            batches[i].count = 0;
            return count <= MAX_MOVES ? i + 1 : 0;
        }
    return 0;
}

int DeferWindowPos(int batch, int hwnd, int after, int x, int y, int cx, int cy, int flags)
{
    if (batch < 1 || batch > MAX_BATCHES || !batches[batch - 1].used || batches[batch - 1].count == MAX_MOVES) return 0;
    MOVE move = { hwnd, after, x, y, cx, cy, flags };
    batches[batch - 1].moves[batches[batch - 1].count++] = move;
    return batch;
}

int EndDeferWindowPos(int batch)
{
    if (batch < 1 || batch > MAX_BATCHES || !batches[batch - 1].used) return 0;
    for (int i = 0; i < batches[batch - 1].count; i++) {
        MOVE *m = &batches[batch - 1].moves[i];
        place_window(m->hwnd, m->after, m->x, m->y, m->cx, m->cy, m->flags);
    }
    batches[batch - 1].used = 0;
    return 1;
}

/* WM_SIZING 532 and WM_MOVING 534 carry a RECT pointer; every other lParam is an Integer. */
int SendMessageA(int hwnd, int msg, int wparam, intptr_t lparam)
{
    intptr_t handle = hwnd, wp = wparam, lp = (msg == 532 || msg == 534) ? lparam : (intptr_t)(int)lparam;
    void *args[4] = { &handle, &msg, &wp, &lp };
    MonoObject *result = invoke("System.Windows.Forms.XplatUI:SendMessage(intptr,System.Windows.Forms.Msg,intptr,intptr)", NULL, args);
    if (msg == 274) { /* WM_SYSCOMMAND: what Windows' default handling does with these commands */
        MonoObject *form = control_from_handle(hwnd);
        int command = wparam & 0xFFF0;
        if (form != NULL && command == 0xF020) set_window_state(form, 1);
        if (form != NULL && command == 0xF030) set_window_state(form, 2);
        if (form != NULL && command == 0xF120) set_window_state(form, 0);
    }
    return result == NULL ? 0 : (int)*(intptr_t *)mono_object_unbox(result);
}

/* GWL_EXSTYLE -20 only: the style is Mono's CreateParams.ExStyle, and WS_EX_APPWINDOW 0x40000 is
 * the form's presence in the taskbar. */
int GetWindowLongA(int hwnd, int index)
{
    MonoObject *ctl = control_from_handle(hwnd);
    MonoObject *params = (ctl == NULL || index != -20) ? NULL : invoke("System.Windows.Forms.Control:get_CreateParams()", ctl, NULL);
    MonoObject *style = params == NULL ? NULL : invoke("System.Windows.Forms.CreateParams:get_ExStyle()", params, NULL);
    return style == NULL ? 0 : *(int *)mono_object_unbox(style);
}

int SetWindowLongA(int hwnd, int index, int value)
{
    int previous = GetWindowLongA(hwnd, index);
    MonoObject *ctl = control_from_handle(hwnd);
    MonoClass *form = mono_class_from_name(mono_image_loaded("System.Windows.Forms"), "System.Windows.Forms", "Form");
    MonoBoolean shown = (value & 0x40000) != 0;
    if (ctl == NULL || index != -20 || !mono_object_isinst(ctl, form)) return 0;
    mono_field_set_value(ctl, mono_class_get_field_from_name(form, "show_in_taskbar"), &shown);
    invoke("System.Windows.Forms.Control:UpdateStyles()", ctl, NULL);
    return previous;
}

/* The caption belongs to the window manager here: no window DC, so callers draw nothing. */
int GetWindowDC(int hwnd)
{
    return 0;
}

/* Application bars: ABM_NEW 0, ABM_REMOVE 1, ABM_QUERYPOS 2, ABM_SETPOS 3,
 * ABM_SETAUTOHIDEBAR 8; edges left 0, top 1, right 2, bottom 3. */
#define MAX_BARS 32
static struct { int hwnd, edge, placed, autohide; RECT rc; } bars[MAX_BARS];

static int find_bar(int hwnd)
{
    for (int i = 0; i < MAX_BARS; i++)
        if (bars[i].hwnd == hwnd && hwnd != 0) return i;
    return -1;
}

/* Pushes rc off the space that the other placed bars on the same edge reserve. */
static void query_pos(APPBARDATA *data)
{
    int width = data->rc.right - data->rc.left, height = data->rc.bottom - data->rc.top;
    for (int i = 0; i < MAX_BARS; i++) {
        RECT *other = &bars[i].rc;
        if (bars[i].hwnd == 0 || bars[i].hwnd == data->hWnd || !bars[i].placed || bars[i].edge != data->uEdge) continue;
        if (data->uEdge == 0 && data->rc.left < other->right) data->rc.left = other->right;
        if (data->uEdge == 1 && data->rc.top < other->bottom) data->rc.top = other->bottom;
        if (data->uEdge == 2 && data->rc.right > other->left) data->rc.right = other->left;
        if (data->uEdge == 3 && data->rc.bottom > other->top) data->rc.bottom = other->top;
    }
    if (data->uEdge == 0) data->rc.right = data->rc.left + width;
    if (data->uEdge == 1) data->rc.bottom = data->rc.top + height;
    if (data->uEdge == 2) data->rc.left = data->rc.right - width;
    if (data->uEdge == 3) data->rc.top = data->rc.bottom - height;
}

int SHAppBarMessage(int message, APPBARDATA *data)
{
    int bar = find_bar(data->hWnd);
    switch (message) {
    case 0:
        if (bar >= 0) return 0;
        for (int i = 0; i < MAX_BARS; i++)
            if (bars[i].hwnd == 0) {
                memset(&bars[i], 0, sizeof bars[i]);
                bars[i].hwnd = data->hWnd;
                return 1;
            }
        return 0;
    case 1:
        if (bar >= 0) memset(&bars[bar], 0, sizeof bars[bar]);
        return 1;
    case 2:
    case 3:
        if (bar < 0) return 0;
        query_pos(data);
        if (message == 3) {
            bars[bar].edge = data->uEdge;
            bars[bar].rc = data->rc;
            bars[bar].placed = 1;
        }
        return 1;
    case 8:
        if (bar < 0) return 0;
        if (data->lParam) {
            for (int i = 0; i < MAX_BARS; i++)
                if (i != bar && bars[i].hwnd != 0 && bars[i].autohide && bars[i].edge == data->uEdge) return 0;
            bars[bar].edge = data->uEdge;
        }
        bars[bar].autohide = data->lParam != 0;
        return 1;
    }
    return 0;
}
