/* A stand-in for Windows' user32, not Windows: the window procedure calls that Form1 makes, and messages typed on standard input. */
#include <pthread.h>
#include <stdio.h>

#define GWL_WNDPROC (-4)

typedef int (*WNDPROC)(int hwnd, int msg, int wParam, int lParam);

static int own_proc(int hwnd, int msg, int wParam, int lParam)
{
    printf("message %d reached the window's own procedure\n", msg);
    fflush(stdout);
    return 0;
}

/* A procedure's handle is its place in this table, counted from 1; 1 is the window's own. */
static WNDPROC procs[64] = { own_proc };
static int count = 1, current = 1, window;

int CallWindowProcA(int handle, int hwnd, int msg, int wParam, int lParam)
{
    if (handle < 1 || handle > count)
        return 0;
    return procs[handle - 1](hwnd, msg, wParam, lParam);
}

static void *send_typed_messages(void *unused)
{
    int msg, wParam, lParam;
    while (scanf("%d %d %d", &msg, &wParam, &lParam) == 3) {
        int result = CallWindowProcA(current, window, msg, wParam, lParam);
        printf("message %d returned %d\n", msg, result);
        fflush(stdout);
    }
    return NULL;
}

int GetWindowLongA(int hwnd, int index)
{
    return index == GWL_WNDPROC ? current : 0;
}

int SetWindowLongA(int hwnd, int index, WNDPROC proc)
{
    int old = current;
    pthread_t reader;
    if (index != GWL_WNDPROC || count == 64)
        return 0;
    procs[count++] = proc;
    current = count;
    if (old == 1) {
        window = hwnd;
        pthread_create(&reader, NULL, send_typed_messages, NULL);
    }
    return old;
}
