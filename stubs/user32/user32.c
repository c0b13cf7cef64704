/* Stand-in for Windows' user32.dll (not on these machines): the two calls Form1 makes to drag its borderless window. */
#include <stdio.h>

int ReleaseCapture(void) { return 1; }

int SendMessage(void *hWnd, int msg, int wParam, int lParam)
{
    fprintf(stderr, "SendMessage 0x%X wParam %d lParam %d\n", msg, wParam, lParam);
    return 0;
}
