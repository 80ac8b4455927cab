/*
 * Stand-in for libTheia22.dll, the vendor's native image-positioning SDK (Windows only, not
 * obtainable here). Built by 004_TheIA/src/TheIA.vbproj with gcc and placed beside TheIA.dll under
 * the SDK's file name; TheIA.dll.config maps kernel32.dll here, so TheiaWrapper's LoadLibrary /
 * GetModuleHandle / FreeLibrary resolve to the three functions below under Mono.
 *
 * It keeps the SDK's state (log file, project, base image) and computes a synthetic WGS84 position
 * from the pixels it is given. The project file (*.dat, the vendor's format is unknown) is read as
 * lines "<image file name> <dx> <dy>": the image's shift in pixels against the project's reference
 * view (other lines are ignored, a missing image has no shift). A pixel less its image's shift
 * gives origin 45 N / 9 E at (0,0), 1e-7 degrees per pixel (row down = south, column right =
 * east), height 100 m, std devs 0.02/0.02/0.04 m; with several images the results are averaged.
 * The answer is the SDK's $POSIM sentence with an NMEA checksum. Windows "\" in paths become "/".
 */
#include <stdio.h>
#include <string.h>
#include <time.h>
#include <strings.h>

#define EXPORT __attribute__((visibility("default")))

static char log_file[1024];
static char project[1024];
static char base_image[1024];
static int module_marker;

#define MAX_SHIFTS 256
static struct { char name[256]; float dx, dy; } shifts[MAX_SHIFTS];
static int n_shifts;

static void copy_path(char *dst, size_t size, const char *src)
{
    char *c;
    snprintf(dst, size, "%s", src ? src : "");
    for (c = dst; *c; c++) if (*c == '\\') *c = '/';
}

/* The shift of an image named by path (only its file name counts, case-insensitively). */
static void image_shift(const char *path, size_t len, float *dx, float *dy)
{
    const char *name = path;
    size_t i, n;
    int k;
    for (i = 0; i < len; i++) if (path[i] == '/' || path[i] == '\\') name = path + i + 1;
    n = len - (size_t)(name - path);
    *dx = *dy = 0;
    for (k = 0; k < n_shifts; k++)
        if (strlen(shifts[k].name) == n && strncasecmp(shifts[k].name, name, n) == 0) {
            *dx = shifts[k].dx; *dy = shifts[k].dy;
            return;
        }
}

static int file_exists(const char *path)
{
    FILE *f = *path ? fopen(path, "rb") : NULL;
    if (!f) return 0;
    fclose(f);
    return 1;
}

static void log_line(const char *what, const char *arg)
{
    FILE *f;
    char stamp[32];
    time_t now = time(NULL);
    if (!log_file[0] || !(f = fopen(log_file, "a"))) return;
    strftime(stamp, sizeof stamp, "%Y-%m-%d %H:%M:%S", localtime(&now));
    fprintf(f, "%s %s %s\n", stamp, what, arg ? arg : "");
    fclose(f);
}

/* kernel32 entries (through the dllmap): the library is never "already loaded", loads always. */
EXPORT void *GetModuleHandle(const char *name) { (void)name; return NULL; }
EXPORT void *LoadLibrary(const char *name) { (void)name; return &module_marker; }
EXPORT int FreeLibrary(void *handle) { (void)handle; return 0; }

EXPORT void QCoreVersion(char *buffer, int size)
{
    if (buffer && size > 0) snprintf(buffer, (size_t)size, "2.2 (stand-in)");
}

EXPORT void QCoreSetLogFile(const char *file)
{
    copy_path(log_file, sizeof log_file, file);
    log_line("QCoreSetLogFile", log_file);
}

EXPORT void QCoreExit(void)
{
    log_line("QCoreExit", NULL);
    project[0] = base_image[0] = 0;
}

EXPORT int QCoreLoadProjectData(const char *file)
{
    char path[1024], line[512];
    FILE *f;
    copy_path(path, sizeof path, file);
    f = path[0] ? fopen(path, "r") : NULL;
    log_line(f ? "QCoreLoadProjectData" : "QCoreLoadProjectData FAILED", path);
    project[0] = base_image[0] = 0;
    n_shifts = 0;
    if (!f) return 0;
    while (n_shifts < MAX_SHIFTS && fgets(line, sizeof line, f))
        if (sscanf(line, "%255s %f %f", shifts[n_shifts].name, &shifts[n_shifts].dx, &shifts[n_shifts].dy) == 3) n_shifts++;
    fclose(f);
    snprintf(project, sizeof project, "%s", path);
    return 1;
}

EXPORT int QCoreSetBaseImage(const char *name)
{
    char path[1024];
    int ok;
    copy_path(path, sizeof path, name);
    ok = project[0] && file_exists(path);
    log_line(ok ? "QCoreSetBaseImage" : "QCoreSetBaseImage FAILED", path);
    if (ok) snprintf(base_image, sizeof base_image, "%s", path);
    return ok;
}

EXPORT int QCorePositionCompute(char *buffer, int size, float *pixels, const char *imageList)
{
    char body[256];
    double x = 0, y = 0, lat, lon;
    float dx, dy;
    int n = 0;
    unsigned char cs = 0;
    const char *c, *end;

    if (!buffer || size <= 0) return 0;
    buffer[0] = 0;
    if (!project[0] || !base_image[0] || !pixels || !imageList || !*imageList) {
        log_line("QCorePositionCompute FAILED", imageList);
        return 0;
    }
    for (c = imageList; ; c = end + 1, n++) {
        end = strchr(c, ',');
        if (!end) end = c + strlen(c);
        image_shift(c, (size_t)(end - c), &dx, &dy);
        x += pixels[2 * n] - dx;
        y += pixels[2 * n + 1] - dy;
        if (!*end) { n++; break; }
    }
    x /= n; y /= n;
    lat = 45.0 - y * 1e-7;
    lon = 9.0 + x * 1e-7;

    snprintf(body, sizeof body, "POSIM,%.9f,%.9f,%.3f,%.3f,%.3f,%.3f,S", lat, lon, 100.0, 0.02, 0.02, 0.04);
    for (c = body; *c; c++) cs ^= (unsigned char)*c;
    snprintf(buffer, (size_t)size, "$%s*%02X", body, cs);
    log_line(buffer, imageList);
    return 1;
}

/* Not used by the forms: the calibration, recording and epipolar entries answer "not done". */
EXPORT int QCoreEpipolarCompute(float *abc, float *point2D, const char *imageName) { (void)abc; (void)point2D; (void)imageName; return 0; }
EXPORT int QCoreRecordStart(const char *path) { (void)path; return 0; }
EXPORT int QCoreRecordRuning(void) { return 0; }
EXPORT int QCoreRecordStop(int save) { (void)save; return 0; }
EXPORT void QCoreCaliStart(int xSize, int ySize, int chessSize) { (void)xSize; (void)ySize; (void)chessSize; }
EXPORT void QCoreCaliStop(void) { }
EXPORT int QCoreCaliRunning(void) { return 0; }
EXPORT int QCoreCaliCapture(void) { return 0; }
EXPORT void QCoreCaliResult(double *k, double *r, double *t, double *f) { (void)k; (void)r; (void)t; (void)f; }
EXPORT void QCoreCaliResult3(double *c) { (void)c; }
