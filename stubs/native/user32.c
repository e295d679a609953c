/* Stand-in for the parts of Windows' user32.dll that the add-in declares. Built by the build into libuser32.so.
   The host delivers WM_HOTKEY to the form itself, so registering a hot key only succeeds. */
#include <stdio.h>

int RegisterHotKey(void *window, int id, int modifiers, int key) { return 1; }

int UnregisterHotKey(void *window, int id) { return 1; }

#define MB_TIMEDOUT 32000

/* MsgBoxEx: the timed notice goes to standard error, and the box is taken as timed out. */
int MessageBoxTimeoutA(int window, const char *text, const char *caption, unsigned type, int language, int timeout) {
    fprintf(stderr, "%s: %s\n", caption, text);
    return MB_TIMEDOUT;
}
