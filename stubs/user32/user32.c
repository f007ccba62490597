/* Plain stand-in for Windows' user32.dll (the window manager), built into libuser32.so beside SolveRia.exe.
 * A window is a file in $USER32_WINDOWS (default /tmp/user32-windows), named by its class and holding
 * its owner's process id on the first line and its title on the second. */
#include <signal.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

static char classes[256][256];
static int count;

static void window_path(const char *cls, char *path) {
    const char *dir = getenv("USER32_WINDOWS");
    snprintf(path, 512, "%s/%s", dir ? dir : "/tmp/user32-windows", cls);
}

/* Reads the window of a class; returns 0 when none, or when its process has ended. */
static int read_window(const char *cls, int *pid, char *title) {
    char path[512];
    window_path(cls, path);
    FILE *f = fopen(path, "r");
    if (!f) return 0;
    int ok = fscanf(f, "%d\n", pid) == 1;
    title[0] = 0;
    if (ok && fgets(title, 256, f)) title[strcspn(title, "\r\n")] = 0;
    fclose(f);
    return ok && kill(*pid, 0) == 0;
}

intptr_t FindWindow(const char *cls, const char *name) {
    int pid, i;
    char title[256];
    if (!cls || !read_window(cls, &pid, title) || (name && strcmp(name, title))) return 0;
    for (i = 0; i < count && strcmp(classes[i], cls); i++);
    if (i == count && count < 256) snprintf(classes[count++], 256, "%s", cls);
    return i + 1;
}

int GetWindowTextA(intptr_t hwnd, char *text, int cch) {
    int pid;
    char title[256];
    if (hwnd < 1 || hwnd > count || cch < 1 || !read_window(classes[hwnd - 1], &pid, title)) return 0;
    snprintf(text, cch, "%s", title);
    return strlen(text);
}

int SetWindowTextA(intptr_t hwnd, const char *text) {
    int pid;
    char title[256], path[512];
    if (hwnd < 1 || hwnd > count || !read_window(classes[hwnd - 1], &pid, title)) return 0;
    window_path(classes[hwnd - 1], path);
    FILE *f = fopen(path, "w");
    if (!f) return 0;
    fprintf(f, "%d\n%s\n", pid, text);
    fclose(f);
    return 1;
}
