/* Stand-in for the Windows console input of kernel32.dll, which this machine lacks: the four
 * functions that NativeMethods declares, working on standard input. Each byte read is one
 * key-down event, a newline comes as the carriage return of Enter. Not Visual Basic, since it
 * stands in for a native Windows library. Build:
 *   gcc -shared -fPIC -o stubs/kernel32.dll.so stubs/kernel32.c */
#include <errno.h>
#include <poll.h>
#include <stdint.h>
#include <stdlib.h>
#include <termios.h>
#include <unistd.h>

#define WAIT_OBJECT_0 0
#define WAIT_TIMEOUT 0x102
#define WAIT_FAILED (-1)

typedef struct {
    int16_t EventType;
    struct {
        int32_t bKeyDown;
        int16_t wRepeatCount, wVirtualKeyCode, wVirtualScanCode;
        uint16_t uChar;
        int32_t dwControlKeyState;
    } KeyEvent;
} INPUT_RECORD_KEY;

static int pending = -1; /* the byte read ahead, or -1 */
static int at_end;
static struct termios saved;

static void restore_terminal(void) { tcsetattr(0, TCSANOW, &saved); }

void *GetStdHandle(int n)
{
    struct termios raw;
    static int done;

    if (n != -10) return (void *)0;
    if (!done && tcgetattr(0, &saved) == 0) {
        raw = saved;
        raw.c_lflag &= ~(ICANON | ECHO);
        raw.c_cc[VMIN] = 1;
        raw.c_cc[VTIME] = 0;
        tcsetattr(0, TCSANOW, &raw);
        atexit(restore_terminal);
    }
    done = 1;
    return (void *)1;
}

/* Reads one byte ahead, waiting at most ms (-1: for ever). 1 when a key is pending, 0 when none,
 * -1 on an error. */
static int fill(int ms)
{
    struct pollfd p = { 0, POLLIN, 0 };
    unsigned char c;
    ssize_t n;

    if (pending >= 0) return 1;
    if (at_end) return 0;
    n = poll(&p, 1, ms);
    if (n < 0) return errno == EINTR ? 0 : -1;
    if (n == 0) return 0;
    n = read(0, &c, 1);
    if (n < 0) return errno == EINTR || errno == EAGAIN ? 0 : -1;
    if (n == 0) at_end = 1;
    else pending = c;
    return n;
}

int WaitForSingleObject(void *h, int ms)
{
    int r = fill(ms);

    if (r < 0) return WAIT_FAILED;
    if (r > 0) return WAIT_OBJECT_0;
    if (at_end) usleep(ms * 1000);
    return WAIT_TIMEOUT;
}

static int take(INPUT_RECORD_KEY *rec, int *count, int ms, int remove)
{
    int r = fill(ms);

    *count = 0;
    if (r < 0) return 0;
    if (r > 0) {
        rec->EventType = 1;
        rec->KeyEvent.bKeyDown = 1;
        rec->KeyEvent.wRepeatCount = 1;
        rec->KeyEvent.wVirtualKeyCode = 0;
        rec->KeyEvent.wVirtualScanCode = 0;
        rec->KeyEvent.uChar = pending == '\n' ? '\r' : pending;
        rec->KeyEvent.dwControlKeyState = 0;
        *count = 1;
        if (remove) pending = -1;
    }
    return 1;
}

int PeekConsoleInputW(void *h, INPUT_RECORD_KEY *rec, int n, int *count)
{
    return take(rec, count, 0, 0);
}

int ReadConsoleInputW(void *h, INPUT_RECORD_KEY *rec, int n, int *count)
{
    return take(rec, count, -1, 1);
}
