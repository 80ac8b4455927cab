/*
 * Stand-in for a video-capture device behind avicap32.dll (capGetDriverDescriptionA,
 * capCreateCaptureWindowA) and for the user32 calls frmWebCam makes on its capture window
 * (SendMessageA, SetWindowPos, DestroyWindow). Built by stubs/WebCamCapture/WebCamCapture.vbproj
 * with gcc as libavicap32.so; NorbeRix.dll.config (010_NorbeRix/src/App.config) maps avicap32.dll
 * and user32 here for NorbeRix.dll only.
 *
 * One device, index 0, "Stand-in camera". It makes 640x480 frames: eight colour bars over a dark
 * band in which a white box moves one step per frame and the frame number is drawn in seven-
 * segment digits. The capture window is an X11 child window of the given parent (under Mono a
 * control's handle is its X window): while the preview is on, a thread paints the current frame
 * into it, scaled to the window, at the preview rate (24-bit TrueColor pixels, as Xvfb has).
 * WM_CAP_EDIT_COPY hands the current frame to the managed half (WebCamCapture.dll,
 * WebCamCapture.Frame.Copy) through Mono's embedding API; that puts it on the clipboard as a
 * Bitmap, where the form reads it. (Mono's X11 clipboard gives a Bitmap back only for data that
 * its own process stored, so the frame cannot be offered from here as an X selection.) libX11
 * and the Mono runtime are looked up at run time: no development headers are needed to build.
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <pthread.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>
#include <unistd.h>

#define EXPORT __attribute__((visibility("default")))

#define WM_CAP 0x400
#define WM_CAP_DRIVER_CONNECT (WM_CAP + 10)
#define WM_CAP_DRIVER_DISCONNECT (WM_CAP + 11)
#define WM_CAP_EDIT_COPY (WM_CAP + 30)
#define WM_CAP_DLG_VIDEOFORMAT (WM_CAP + 41)
#define WM_CAP_SET_PREVIEW (WM_CAP + 50)
#define WM_CAP_SET_PREVIEWRATE (WM_CAP + 52)
#define WM_CAP_SET_SCALE (WM_CAP + 53)
#define WM_CAP_GET_STATUS (WM_CAP + 54)
#define SWP_NOSIZE 0x1
#define SWP_NOMOVE 0x2

#define FRAME_W 640
#define FRAME_H 480

/* ---- the device: frame generator ---------------------------------------------------------- */

static const unsigned bars[8] = { 0xFFFFFF, 0xFFFF00, 0x00FFFF, 0x00FF00, 0xFF00FF, 0xFF0000, 0x0000FF, 0x000000 };
/* Segments a..g of the digits 0-9 (bit 0 = a). */
static const unsigned char digit_segments[10] = { 0x3F, 0x06, 0x5B, 0x4F, 0x66, 0x6D, 0x7D, 0x07, 0x7F, 0x6F };

typedef void (*fill_fn)(void *ctx, int x, int y, int w, int h, unsigned rgb);

/* Draws frame number n at size w x h through fill (x, y, w, h in frame pixels, scaled here). */
static void draw_frame(fill_fn fill, void *ctx, int w, int h, unsigned n)
{
    int i, band = h * 2 / 3, box = h / 10;
    int travel = w - box > 0 ? w - box : 1;
    for (i = 0; i < 8; i++)
        fill(ctx, w * i / 8, 0, w * (i + 1) / 8 - w * i / 8, band, bars[i]);
    fill(ctx, 0, band, w, h - band, 0x202040);
    fill(ctx, (int)((n * 8u) % (unsigned)travel), band + box / 2, box, box, 0xFFFFFF);
    /* Frame number, 6 digits, bottom right. */
    {
        int dh = (h - band) / 3, dw = dh / 2, t = dh / 8 + 1, x0 = w - 7 * (dw + t * 2), y0 = h - dh - t * 3;
        unsigned v = n;
        for (i = 5; i >= 0; i--, v /= 10) {
            int x = x0 + i * (dw + t * 2), hh = dh / 2;
            unsigned char s = digit_segments[v % 10];
            if (s & 0x01) fill(ctx, x, y0, dw, t, 0x00FF00);
            if (s & 0x02) fill(ctx, x + dw - t, y0, t, hh, 0x00FF00);
            if (s & 0x04) fill(ctx, x + dw - t, y0 + hh, t, hh, 0x00FF00);
            if (s & 0x08) fill(ctx, x, y0 + dh - t, dw, t, 0x00FF00);
            if (s & 0x10) fill(ctx, x, y0 + hh, t, hh, 0x00FF00);
            if (s & 0x20) fill(ctx, x, y0, t, hh, 0x00FF00);
            if (s & 0x40) fill(ctx, x, y0 + hh - t / 2, dw, t, 0x00FF00);
        }
    }
}

static void fill_buffer(void *ctx, int x, int y, int w, int h, unsigned rgb)
{
    unsigned *px = ctx;
    int r, c;
    for (r = y < 0 ? 0 : y; r < y + h && r < FRAME_H; r++)
        for (c = x < 0 ? 0 : x; c < x + w && c < FRAME_W; c++)
            px[r * FRAME_W + c] = 0xFF000000u | rgb;
}

/* ---- libX11, loaded at run time ------------------------------------------------------------ */

typedef struct _XDisplay Display;
typedef unsigned long XID;
typedef void *GC;
typedef struct { int type; Display *display; XID resourceid; unsigned long serial;
                 unsigned char error_code, request_code, minor_code; } XErrorEvent;
typedef int (*XErrorHandler)(Display *, XErrorEvent *);

static struct {
    Display *(*OpenDisplay)(const char *);
    XID (*CreateSimpleWindow)(Display *, XID, int, int, unsigned, unsigned, unsigned, unsigned long, unsigned long);
    int (*MapWindow)(Display *, XID);
    int (*MoveResizeWindow)(Display *, XID, int, int, unsigned, unsigned);
    int (*ResizeWindow)(Display *, XID, unsigned, unsigned);
    int (*DestroyWindow)(Display *, XID);
    GC (*CreateGC)(Display *, XID, unsigned long, void *);
    int (*FreeGC)(Display *, GC);
    int (*SetForeground)(Display *, GC, unsigned long);
    int (*FillRectangle)(Display *, XID, GC, int, int, unsigned, unsigned);
    int (*Flush)(Display *);
    int (*Sync)(Display *, int);
    XErrorHandler (*SetErrorHandler)(XErrorHandler);
} x;

static Display *dpy;
static XErrorHandler previous_handler;

/* Errors on this library's own connection (e.g. the parent window already destroyed by the
   form) are ignored; all others go to the handler that was there before (Mono's). */
static int on_x_error(Display *d, XErrorEvent *e)
{
    if (d == dpy) return 0;
    return previous_handler ? previous_handler(d, e) : 0;
}

static int open_x(void)
{
    void *lib;
    if (dpy) return 1;
    lib = dlopen("libX11.so.6", RTLD_NOW | RTLD_GLOBAL);
    if (!lib) return 0;
#define SYM(f) *(void **)&x.f = dlsym(lib, "X" #f)
    SYM(OpenDisplay); SYM(CreateSimpleWindow); SYM(MapWindow); SYM(MoveResizeWindow); SYM(ResizeWindow);
    SYM(DestroyWindow); SYM(CreateGC); SYM(FreeGC); SYM(SetForeground); SYM(FillRectangle); SYM(Flush);
    SYM(Sync); SYM(SetErrorHandler);
#undef SYM
    if (!x.OpenDisplay || !x.SetErrorHandler) return 0;
    dpy = x.OpenDisplay(NULL);
    if (!dpy) return 0;
    previous_handler = x.SetErrorHandler(on_x_error);
    return 1;
}

/* ---- capture window state ------------------------------------------------------------------ */

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static XID window;            /* the capture window (0: none) */
static GC gc;
static int win_w, win_h;
static int connected, previewing, scale, rate_ms = 66;
static unsigned frame_no;
static struct timespec connected_at;
static pthread_t painter;
static int painter_started;

struct scaled { int w, h; };

static void fill_window(void *ctx, int fx, int fy, int fw, int fh, unsigned rgb)
{
    struct scaled *s = ctx;
    int x0 = fx * s->w / FRAME_W, y0 = fy * s->h / FRAME_H;
    int x1 = (fx + fw) * s->w / FRAME_W, y1 = (fy + fh) * s->h / FRAME_H;
    if (x1 <= x0 || y1 <= y0) return;
    x.SetForeground(dpy, gc, rgb);
    x.FillRectangle(dpy, window, gc, x0, y0, (unsigned)(x1 - x0), (unsigned)(y1 - y0));
}

/* Paints a new frame into the capture window while the preview is on. */
static void *paint_loop(void *arg)
{
    (void)arg;
    for (;;) {
        int wait;
        pthread_mutex_lock(&lock);
        if (window && connected && previewing) {
            struct scaled s = { scale ? win_w : FRAME_W, scale ? win_h : FRAME_H };
            frame_no++;
            draw_frame(fill_window, &s, FRAME_W, FRAME_H, frame_no);
            x.Flush(dpy);
        }
        wait = rate_ms > 10 ? rate_ms : 10;
        pthread_mutex_unlock(&lock);
        usleep((useconds_t)wait * 1000);
    }
    return NULL;
}

/* ---- Mono embedding API: the managed half puts the frame on the clipboard -------------------- */

static int copy_to_clipboard(unsigned *pixels)
{
    void *(*domain_get)(void) = dlsym(RTLD_DEFAULT, "mono_domain_get");
    void *(*assembly_open)(void *, const char *) = dlsym(RTLD_DEFAULT, "mono_domain_assembly_open");
    void *(*get_image)(void *) = dlsym(RTLD_DEFAULT, "mono_assembly_get_image");
    void *(*class_from_name)(void *, const char *, const char *) = dlsym(RTLD_DEFAULT, "mono_class_from_name");
    void *(*method_from_name)(void *, const char *, int) = dlsym(RTLD_DEFAULT, "mono_class_get_method_from_name");
    void *(*invoke)(void *, void *, void **, void **) = dlsym(RTLD_DEFAULT, "mono_runtime_invoke");
    Dl_info info;
    char path[4096], *slash;
    void *assembly, *klass, *method, *exc = NULL, *args[3];
    int w = FRAME_W, h = FRAME_H;

    if (!domain_get || !assembly_open || !get_image || !class_from_name || !method_from_name || !invoke) return 0;
    if (!dladdr((void *)copy_to_clipboard, &info) || !info.dli_fname) return 0;
    snprintf(path, sizeof path, "%s", info.dli_fname);
    slash = strrchr(path, '/');
    snprintf(slash ? slash + 1 : path, sizeof path - (size_t)(slash ? slash + 1 - path : 0), "WebCamCapture.dll");
    assembly = assembly_open(domain_get(), path);
    if (!assembly) return 0;
    klass = class_from_name(get_image(assembly), "WebCamCapture", "Frame");
    method = klass ? method_from_name(klass, "Copy", 3) : NULL;
    if (!method) return 0;
    args[0] = &w; args[1] = &h; args[2] = &pixels;
    invoke(method, NULL, args, &exc);
    return exc == NULL;
}

/* ---- avicap32 ------------------------------------------------------------------------------ */

EXPORT int capGetDriverDescriptionA(short index, char *name, int name_len, char *version, int version_len)
{
    if (index != 0) return 0;
    if (name && name_len > 0) snprintf(name, (size_t)name_len, "%s", "Stand-in camera");
    if (version && version_len > 0) snprintf(version, (size_t)version_len, "%s", "1.0 (640x480, generated)");
    return 1;
}

EXPORT int capCreateCaptureWindowA(const char *title, int style, int left, int top, int width, short height,
                                   int parent, int id)
{
    (void)title; (void)style; (void)id;
    pthread_mutex_lock(&lock);
    if (!open_x() || parent == 0) { pthread_mutex_unlock(&lock); return 0; }
    if (window) { x.DestroyWindow(dpy, window); x.FreeGC(dpy, gc); }
    win_w = width > 0 ? width : FRAME_W;
    win_h = height > 0 ? height : FRAME_H;
    window = x.CreateSimpleWindow(dpy, (XID)(unsigned)parent, left, top, (unsigned)win_w, (unsigned)win_h, 0, 0, 0);
    gc = x.CreateGC(dpy, window, 0, NULL);
    x.MapWindow(dpy, window);
    x.Sync(dpy, 0);
    connected = previewing = 0;
    if (!painter_started && pthread_create(&painter, NULL, paint_loop, NULL) == 0) {
        pthread_detach(painter);
        painter_started = 1;
    }
    pthread_mutex_unlock(&lock);
    return (int)window;
}

/* ---- user32 -------------------------------------------------------------------------------- */

EXPORT int SendMessageA(int hwnd, int msg, int wparam, int *lparam)
{
    int result = 0;
    unsigned *pixels = NULL;
    pthread_mutex_lock(&lock);
    if (hwnd == 0 || (XID)(unsigned)hwnd != window) { pthread_mutex_unlock(&lock); return 0; }
    switch (msg) {
    case WM_CAP_DRIVER_CONNECT:
        if (wparam == 0) {
            connected = 1;
            frame_no = 0;
            clock_gettime(CLOCK_MONOTONIC, &connected_at);
            result = 1;
        }
        break;
    case WM_CAP_DRIVER_DISCONNECT:
        result = connected;
        connected = previewing = 0;
        break;
    case WM_CAP_SET_SCALE: scale = wparam != 0; result = connected; break;
    case WM_CAP_SET_PREVIEWRATE: if (wparam > 0) rate_ms = wparam; result = connected; break;
    case WM_CAP_SET_PREVIEW: previewing = connected && wparam != 0; result = connected; break;
    case WM_CAP_GET_STATUS:
        /* CAPSTATUS: width, height, live, overlay, scale, scroll x, y, default palette, audio,
           file exists, current frame, dropped, wave samples, elapsed ms, ... (Integers). */
        if (connected && lparam && wparam >= 14 * 4) {
            struct timespec now;
            clock_gettime(CLOCK_MONOTONIC, &now);
            memset(lparam, 0, (size_t)wparam);
            lparam[0] = FRAME_W; lparam[1] = FRAME_H; lparam[2] = previewing; lparam[4] = scale;
            lparam[7] = 1; lparam[10] = (int)frame_no;
            lparam[13] = (int)((now.tv_sec - connected_at.tv_sec) * 1000 + (now.tv_nsec - connected_at.tv_nsec) / 1000000);
            result = 1;
        }
        break;
    case WM_CAP_EDIT_COPY:
        if (connected) {
            pixels = malloc(sizeof(unsigned) * FRAME_W * FRAME_H);
            if (pixels) draw_frame(fill_buffer, pixels, FRAME_W, FRAME_H, frame_no);
        }
        break;
    case WM_CAP_DLG_VIDEOFORMAT: /* the stand-in has one fixed format and no dialog */
    default:
        break;
    }
    pthread_mutex_unlock(&lock);
    if (pixels) {   /* outside the lock: the managed side runs the clipboard's message loop */
        result = copy_to_clipboard(pixels);
        free(pixels);
    }
    return result;
}

EXPORT int SetWindowPos(int hwnd, int after, int left, int top, int width, int height, int flags)
{
    (void)after;
    pthread_mutex_lock(&lock);
    if (hwnd == 0 || (XID)(unsigned)hwnd != window) { pthread_mutex_unlock(&lock); return 0; }
    if (!(flags & SWP_NOSIZE) && width > 0 && height > 0) { win_w = width; win_h = height; }
    if (!(flags & SWP_NOMOVE)) x.MoveResizeWindow(dpy, window, left, top, (unsigned)win_w, (unsigned)win_h);
    else x.ResizeWindow(dpy, window, (unsigned)win_w, (unsigned)win_h);
    x.Flush(dpy);
    pthread_mutex_unlock(&lock);
    return 1;
}

EXPORT int DestroyWindow(int hwnd)
{
    pthread_mutex_lock(&lock);
    if (hwnd == 0 || (XID)(unsigned)hwnd != window) { pthread_mutex_unlock(&lock); return 0; }
    connected = previewing = 0;
    x.DestroyWindow(dpy, window);
    x.FreeGC(dpy, gc);
    x.Sync(dpy, 0);
    window = 0;
    pthread_mutex_unlock(&lock);
    return 1;
}
