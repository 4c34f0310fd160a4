/* Stand-in for the host program's side of its messages to PhraseWriter (MessageQueue):
 * "hostmsg NAME [TITLE]" registers the window message NAME (ALMEBEX_CHANGE_LANGUAGE_MSG,
 * ALMEBEX_UPDATE_MSG or ALMEBEX_SHOW_MENUE_MSG) and posts it to the window titled TITLE
 * (default "PhraseWriter"), through the user32 stand-in. */
#include <stdio.h>

unsigned RegisterWindowMessageA(const char *name);
long FindWindowA(const char *cls, const char *title);
int PostMessageA(long hwnd, int msg, int wparam, int lparam);

int main(int argc, char **argv) {
    if (argc < 2) {
        fprintf(stderr, "usage: hostmsg MESSAGE_NAME [WINDOW_TITLE]\n");
        return 2;
    }
    long hwnd = FindWindowA(NULL, argc > 2 ? argv[2] : "PhraseWriter");
    if (!hwnd) {
        fprintf(stderr, "hostmsg: no such window\n");
        return 1;
    }
    return PostMessageA(hwnd, RegisterWindowMessageA(argv[1]), 0, 0) ? 0 : 1;
}
