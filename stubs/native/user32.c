/*
 * Plain stand-in of the user32 function that the VB code declares
 * (ShowScrollBar in MdiMain.vb): Mono on Linux has no user32, so calling it
 * would throw EntryPointNotFoundException.  It changes nothing and reports success.
 */
#include <stdint.h>

int ShowScrollBar(intptr_t hwnd, int bar, int show) { (void)hwnd; (void)bar; (void)show; return 1; }
