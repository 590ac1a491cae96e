/*
 * Stand-in for the Windows user32.dll functions the program declares (Mono looks for
 * libuser32.so beside the program): GetAsyncKeyState (frmDPMain), GetLastInputInfo
 * (modNDPerformance), SendMessage / SendMessageA (ctlDPLinkedTextBox, modNDInterface), HideCaret,
 * GetScrollInfo, SetScrollInfo (ctlDPLinkedTextBox) and ShowScrollBar (ctlDPSubpanel_Model).
 *
 * Without Windows there is no global key state, no input history and no native window behind a
 * handle, so: no key reads as pressed, the last input is taken as the moment the program loaded
 * this library (so the machine counts as idle once the threshold passes), messages and caret or
 * scroll-bar calls do nothing, and scroll info reads as an empty range at position 0.
 */
#include <stdint.h>
#include <string.h>
#include <time.h>

#define EXPORT __attribute__((visibility("default")))

typedef struct { int32_t cbSize, dwTime; } LASTINPUTINFO;
typedef struct { int32_t cbSize, fMask, nMin, nMax, nPage, nPos, nTrackPos; } SCROLLINFO;

/* Milliseconds on the clock Mono's Environment.TickCount reads. */
static int32_t ticks(void)
{
    struct timespec ts;
    clock_gettime(CLOCK_MONOTONIC, &ts);
    return (int32_t)((int64_t)ts.tv_sec * 1000 + ts.tv_nsec / 1000000);
}

static int32_t loaded_at;
__attribute__((constructor)) static void on_load(void) { loaded_at = ticks(); }

EXPORT int16_t GetAsyncKeyState(int32_t vKey) { (void)vKey; return 0; }

EXPORT int32_t GetLastInputInfo(LASTINPUTINFO *plii)
{
    if (plii == NULL || plii->cbSize != (int32_t)sizeof(LASTINPUTINFO)) return 0;
    plii->dwTime = loaded_at;
    return 1;
}

EXPORT intptr_t SendMessage(void *hWnd, uint32_t msg, intptr_t wParam, intptr_t lParam)
{
    (void)hWnd; (void)msg; (void)wParam; (void)lParam; return 0;
}

EXPORT intptr_t SendMessageA(void *hWnd, uint32_t msg, intptr_t wParam, intptr_t lParam)
{
    return SendMessage(hWnd, msg, wParam, lParam);
}

EXPORT int32_t HideCaret(int32_t hWnd) { (void)hWnd; return 1; }

EXPORT int32_t GetScrollInfo(void *hWnd, int32_t nBar, SCROLLINFO *si)
{
    (void)hWnd; (void)nBar;
    if (si == NULL) return 0;
    si->nMin = si->nMax = si->nPage = si->nPos = si->nTrackPos = 0;
    return 0;                                   /* no scroll bar */
}

/* Declared with nBar As Long and the structure by value. */
EXPORT int32_t SetScrollInfo(void *hWnd, int64_t nBar, SCROLLINFO si, int32_t fRedraw)
{
    (void)hWnd; (void)nBar; (void)fRedraw; return si.nPos;
}

/* Declared with every parameter As Long. */
EXPORT int64_t ShowScrollBar(int64_t hWnd, int64_t wBar, int64_t bShow)
{
    (void)hWnd; (void)wBar; (void)bShow; return 1;
}
