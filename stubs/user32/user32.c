/* Stand-in for the Windows user32 library: each function that GEtScreen calls hands the call
   to the handler that the Google Earth stand-in (stubs/EARTHLib) registers when it starts. */
#include <stdint.h>

typedef int (*user32_handler)(int call, intptr_t hwnd, intptr_t a, intptr_t b, int *rect);
static user32_handler handler;

void RegisterUser32Handler(user32_handler h) { handler = h; }

static int pass(int call, intptr_t hwnd, intptr_t a, intptr_t b, int *rect)
{
    return handler ? handler(call, hwnd, a, b, rect) : 0;
}

int GetParent(int hwnd) { return pass(1, hwnd, 0, 0, 0); }
int SetParent(intptr_t child, intptr_t parent) { return pass(2, child, parent, 0, 0); }
int ShowWindow(int hwnd, int cmd) { return pass(3, hwnd, cmd, 0, 0); }
int GetWindowRect(int hwnd, int *rect) { return pass(4, hwnd, 0, 0, rect); }
int SetForegroundWindow(int hwnd) { return pass(5, hwnd, 0, 0, 0); }
int SendMessageA(int hwnd, int msg, int wParam, int lParam) { return pass(6, hwnd, msg, wParam, 0); }
