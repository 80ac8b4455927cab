/* Stand-in for user32.dll's GetWindowRect (Windows only), mapped in by ge_exe.exe.config's dllmap.
 * The only window asked for is the render window of the EARTHLib stand-in (ApplicationGE.GetRenderHwnd),
 * which lies at the top-left of the screen with the size below. */
#define RENDER_WIDTH 1024
#define RENDER_HEIGHT 768

int GetWindowRect(void *hwnd, int *rect)
{
    if (rect == 0) return 0;
    rect[0] = 0;             /* left */
    rect[1] = 0;             /* top */
    rect[2] = RENDER_WIDTH;  /* right */
    rect[3] = RENDER_HEIGHT; /* bottom */
    return 1;
}
