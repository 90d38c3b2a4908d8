/* Stand-in, not the real thing: a plain replacement for the Windows capture driver (avicap32.dll)
 * and the user32 calls that Form1 declares, so that the program runs under Mono on Linux.
 * Its camera is a list of picture files, one device a file: CAMERA_FRAMES=a.png:b.bmp.
 * Built as libavicap32.so; libuser32.so is a link to it, so both names share one state.
 * Nothing draws a live preview; WM_CAP_EDIT_COPY puts the connected device's picture onto the
 * clipboard of the Mono process that loaded this library, through Mono's embedding API.
 * Each call writes one line with its arguments to standard error. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <mono/jit/jit.h>
#include <mono/metadata/assembly.h>

#define WM_CAP 0x400
#define MAX_WINDOWS 1024

/* state[h] of window handle h: 0 none (never made, or destroyed), 1 open, 2 + d connected to device d */
static int state[MAX_WINDOWS + 1];
static int windows;

/* Copies device i's picture file into out; returns 0 when there is no device i. */
static int device_file(int i, char *out, size_t size)
{
    const char *s = getenv("CAMERA_FRAMES");
    if (i < 0 || s == NULL || *s == 0) return 0;
    for (; i > 0; i--) {
        s = strchr(s, ':');
        if (s == NULL) return 0;
        s++;
    }
    size_t len = strcspn(s, ":");
    if (len == 0 || len >= size) return 0;
    memcpy(out, s, len);
    out[len] = 0;
    return 1;
}

int capGetDriverDescriptionA(short driver, char *name, int name_size, char *ver, int ver_size)
{
    char file[4096];
    int found = device_file(driver, file, sizeof file);
    if (found) {
        const char *base = strrchr(file, '/');
        snprintf(name, name_size, "%s", base ? base + 1 : file);
    }
    fprintf(stderr, "avicap32: capGetDriverDescriptionA(%d) -> %s\n", driver, found ? name : "False");
    return found;
}

int capCreateCaptureWindowA(char *title, int style, int x, int y, int width, short height, int parent, int id)
{
    int hwnd = windows < MAX_WINDOWS ? ++windows : 0;
    state[hwnd] = hwnd != 0;
    fprintf(stderr, "avicap32: capCreateCaptureWindowA(\"%s\", style=%#x, %d, %d, %dx%d, parent=%d, id=%d) -> %d\n",
            title, style, x, y, width, height, parent, id, hwnd);
    return hwnd;
}

static MonoMethod *method(const char *assembly, const char *ns, const char *cls, const char *name, MonoClass **klass)
{
    MonoImage *image = mono_image_loaded(assembly);
    MonoClass *c = image ? mono_class_from_name(image, ns, cls) : NULL;
    if (klass) *klass = c;
    return c ? mono_class_get_method_from_name(c, name, 1) : NULL;
}

/* Clipboard.SetDataObject(New DataObject(Image.FromFile(file))) */
static int copy_to_clipboard(const char *file)
{
    MonoClass *data_class;
    MonoMethod *from_file = method("System.Drawing", "System.Drawing", "Image", "FromFile", NULL);
    MonoMethod *data_new = method("System.Windows.Forms", "System.Windows.Forms", "DataObject", ".ctor", &data_class);
    MonoMethod *set_data = method("System.Windows.Forms", "System.Windows.Forms", "Clipboard", "SetDataObject", NULL);
    if (!from_file || !data_new || !set_data) return 0;
    MonoObject *exc = NULL;
    void *args[1] = { mono_string_new(mono_domain_get(), file) };
    MonoObject *image = mono_runtime_invoke(from_file, NULL, args, &exc);
    if (exc) return 0;
    MonoObject *data = mono_object_new(mono_domain_get(), data_class);
    args[0] = image;
    mono_runtime_invoke(data_new, data, args, &exc);
    if (exc) return 0;
    args[0] = data;
    mono_runtime_invoke(set_data, NULL, args, &exc);
    return exc == NULL;
}

int SendMessageA(int hwnd, int msg, int wparam, int lparam)
{
    int open = hwnd > 0 && hwnd <= MAX_WINDOWS && state[hwnd] != 0;
    int result = 1;
    const char *what = "";
    char file[4096];
    switch (msg - WM_CAP) {
    case 10:
        what = "WM_CAP_DRIVER_CONNECT";
        result = open && device_file(wparam, file, sizeof file);
        if (result) state[hwnd] = 2 + wparam;
        break;
    case 11:
        what = "WM_CAP_DRIVER_DISCONNECT";
        result = open && state[hwnd] >= 2;
        if (result) state[hwnd] = 1;
        break;
    case 30:
        what = "WM_CAP_EDIT_COPY";
        result = open && state[hwnd] >= 2 && device_file(state[hwnd] - 2, file, sizeof file)
                 && copy_to_clipboard(file);
        break;
    case 50: what = "WM_CAP_SET_PREVIEW"; break;
    case 52: what = "WM_CAP_SET_PREVIEWRATE"; break;
    case 53: what = "WM_CAP_SET_SCALE"; break;
    }
    fprintf(stderr, "avicap32: SendMessageA(%d, %s %#x, %d, %d) -> %d\n", hwnd, what, msg, wparam, lparam, result);
    return result;
}

int SetWindowPos(int hwnd, int after, int x, int y, int cx, int cy, int flags)
{
    fprintf(stderr, "avicap32: SetWindowPos(%d, %d, %d, %d, %dx%d, flags=%#x) -> 1\n", hwnd, after, x, y, cx, cy, flags);
    return 1;
}

int DestroyWindow(int hwnd)
{
    int open = hwnd > 0 && hwnd <= MAX_WINDOWS && state[hwnd] != 0;
    if (open) state[hwnd] = 0;
    fprintf(stderr, "avicap32: DestroyWindow(%d) -> %d\n", hwnd, open);
    return open;
}
