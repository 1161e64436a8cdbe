/*
 * Plain stand-in of a renderer: the gdi32 functions that the VB code declares
 * (Basic_Routines.vb), for running under Mono on Linux.  It draws nothing;
 * every call reports success (nonzero / a nonzero handle).
 */
#include <stdint.h>

int SetMapMode(int hdc, int mode) { (void)hdc; (void)mode; return 1; }
int SetPixelV(int hdc, int x, int y, int color) { (void)hdc; (void)x; (void)y; (void)color; return 1; }
int SetViewportExtEx(int hdc, int x, int y, intptr_t size) { (void)hdc; (void)x; (void)y; (void)size; return 1; }
int SetViewportOrgEx(int hdc, int x, int y, intptr_t pt) { (void)hdc; (void)x; (void)y; (void)pt; return 1; }
int SetWindowExtEx(int hdc, int x, int y, intptr_t size) { (void)hdc; (void)x; (void)y; (void)size; return 1; }
int SetWindowOrgEx(int hdc, int x, int y, intptr_t pt) { (void)hdc; (void)x; (void)y; (void)pt; return 1; }
int SaveDC(int hdc) { (void)hdc; return 1; }
int RestoreDC(int hdc, int saved) { (void)hdc; (void)saved; return 1; }
int LineTo(int hdc, int x, int y) { (void)hdc; (void)x; (void)y; return 1; }
int MoveToEx(int hdc, int x, int y, intptr_t pt) { (void)hdc; (void)x; (void)y; (void)pt; return 1; }
int CreatePen(int style, int width, int color) { (void)style; (void)width; (void)color; return 1; }
int SelectObject(int hdc, int obj) { (void)hdc; (void)obj; return 1; }
int DeleteObject(int obj) { (void)obj; return 1; }
