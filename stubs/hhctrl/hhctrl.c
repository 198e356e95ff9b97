/*
 * hhctrl.c - stand-in for the Windows HTML Help viewer (hhctrl.ocx) under Mono on Linux.
 *
 * It is not HTML Help: it shows no help pages.  It exports HtmlHelpA, as mdlHtmlHelp declares it,
 * so that the program's help buttons (F1 / 説明, menu 5100) work.  A display command opens a separate
 * window (Debian x11-utils' xmessage) naming the help file and the topic or context id asked for;
 * HH_CLOSE_ALL closes it.  The window takes the focus, and when it is closed the window manager gives
 * the focus back to the form, whose Activated handler ends the caller's wait (HelpFocusOnFlag).
 * QuataNo.exe.config maps hhctrl.ocx to libhhctrl.so with Mono's dllmap.
 *
 * Build: cc -shared -fPIC -o libhhctrl.so hhctrl.c   (QuataNo.vbproj does this into the output folder)
 */
#include <signal.h>
#include <spawn.h>
#include <stdint.h>
#include <stdio.h>
#include <sys/types.h>
#include <sys/wait.h>

extern char **environ;

#define HH_DISPLAY_TOPIC  0x00
#define HH_DISPLAY_TOC    0x01
#define HH_DISPLAY_INDEX  0x02
#define HH_DISPLAY_SEARCH 0x03
#define HH_HELP_CONTEXT   0x0F
#define HH_CLOSE_ALL      0x12

static pid_t help_pid = 0;      /* the open help window, 0 if none */

static void close_help(void)
{
    int st;
    if (help_pid > 0) {
        /* The user may have closed it already; only a running window is ended. */
        if (waitpid(help_pid, &st, WNOHANG) == 0) {
            kill(help_pid, SIGTERM);
            waitpid(help_pid, &st, 0);
        }
    }
    help_pid = 0;
}

static int show_help(const char *file, const char *what)
{
    char msg[2048];
    char *argv[] = { "xmessage", "-title", "HTML Help (stand-in)", "-buttons", "Close:0",
                     "-default", "Close", msg, NULL };
    pid_t pid;

    close_help();               /* one help window at a time, as HTML Help reuses its window */
    snprintf(msg, sizeof msg, "HTML Help stand-in (hhctrl.ocx)\n\nHelp file: %s\n%s",
             file ? file : "", what);
    if (posix_spawnp(&pid, "xmessage", NULL, NULL, argv, environ) != 0)
        return 0;
    help_pid = pid;
    return (int)pid;            /* HtmlHelp returns the window; any non-zero value */
}

/* HWND HtmlHelpA(HWND hwndCaller, LPCSTR pszFile, UINT uCommand, DWORD_PTR dwData)
 * dwData is an Integer (context id) or a String (topic, index keyword) in mdlHtmlHelp. */
int HtmlHelpA(int hwndCaller, const char *pszFile, unsigned int uCommand, intptr_t dwData)
{
    char what[1024];
    const char *s = (const char *)dwData;

    (void)hwndCaller;
    switch (uCommand) {
    case HH_DISPLAY_TOPIC:
        snprintf(what, sizeof what, "Topic: %s", s ? s : "(default)");
        return show_help(pszFile, what);
    case HH_DISPLAY_TOC:
        return show_help(pszFile, "Contents");
    case HH_DISPLAY_INDEX:
        snprintf(what, sizeof what, "Index keyword: %s", s ? s : "");
        return show_help(pszFile, what);
    case HH_DISPLAY_SEARCH:
        return show_help(pszFile, "Search");
    case HH_HELP_CONTEXT:
        snprintf(what, sizeof what, "Context id: %d", (int)dwData);
        return show_help(pszFile, what);
    case HH_CLOSE_ALL:
        close_help();
        return 0;
    default:
        return 0;
    }
}
