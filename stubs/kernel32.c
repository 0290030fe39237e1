/* Stand-in for Windows' kernel32 process snapshot (CreateToolhelp32Snapshot, Process32First,
 * Process32Next, CloseHandle), so that the receiver's single-instance check runs under Mono.
 * The snapshot lists the processes running now from /proc; a process run by Mono carries the
 * name of the .exe it runs.  Build: gcc -shared -fPIC -o libkernel32.so kernel32.c */
#include <dirent.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

#define NAME_LEN 261
#define MAX_SNAPSHOTS 16

/* As basWinAPI's PROCESSENTRY32: nine 32-bit integers, then the file name (ANSI). */
typedef struct {
    int size, ref_count, process_id, heap_id, module_id, thread_count, parent_process_id,
        base_priority, flags;
    char file_name[NAME_LEN];
} process_entry;

typedef struct {
    int count, next;
    int *pids;
    char (*names)[NAME_LEN];
} snapshot;

static snapshot *snapshots[MAX_SNAPSHOTS];

/* The file name of the process's program, or for Mono the first .exe among its arguments. */
static int process_name(int pid, char *name)
{
    char path[64], buf[4096];
    const char *base, *arg;
    ssize_t len;
    FILE *f;
    size_t n;

    snprintf(path, sizeof path, "/proc/%d/exe", pid);
    len = readlink(path, buf, sizeof buf - 1);
    if (len <= 0)
        return 0;
    buf[len] = 0;
    base = strrchr(buf, '/') ? strrchr(buf, '/') + 1 : buf;
    snprintf(name, NAME_LEN, "%s", base);
    if (strncmp(base, "mono", 4) != 0)
        return 1;

    snprintf(path, sizeof path, "/proc/%d/cmdline", pid);
    if ((f = fopen(path, "rb")) == NULL)
        return 1;
    n = fread(buf, 1, sizeof buf - 1, f);
    fclose(f);
    buf[n] = 0;
    for (arg = buf; arg < buf + n; arg += strlen(arg) + 1) {
        len = (ssize_t)strlen(arg);
        if (len > 4 && strcasecmp(arg + len - 4, ".exe") == 0) {
            base = strrchr(arg, '/') ? strrchr(arg, '/') + 1 : arg;
            snprintf(name, NAME_LEN, "%s", base);
            break;
        }
    }
    return 1;
}

int CreateToolhelp32Snapshot(int flags, int process_id)
{
    DIR *dir;
    struct dirent *e;
    snapshot *s;
    int slot, pid;

    for (slot = 0; slot < MAX_SNAPSHOTS && snapshots[slot]; slot++)
        ;
    if (slot == MAX_SNAPSHOTS || (dir = opendir("/proc")) == NULL)
        return -1;
    s = calloc(1, sizeof *s);
    while ((e = readdir(dir)) != NULL) {
        if ((pid = atoi(e->d_name)) <= 0)
            continue;
        s->pids = realloc(s->pids, (s->count + 1) * sizeof *s->pids);
        s->names = realloc(s->names, (s->count + 1) * sizeof *s->names);
        if (process_name(pid, s->names[s->count]))
            s->pids[s->count++] = pid;
    }
    closedir(dir);
    snapshots[slot] = s;
    return slot + 1;
}

static snapshot *find(int handle)
{
    return handle >= 1 && handle <= MAX_SNAPSHOTS ? snapshots[handle - 1] : NULL;
}

int Process32Next(int handle, process_entry *entry)
{
    snapshot *s = find(handle);

    if (s == NULL || s->next >= s->count)
        return 0;
    entry->process_id = s->pids[s->next];
    memcpy(entry->file_name, s->names[s->next], NAME_LEN);
    s->next++;
    return 1;
}

int Process32First(int handle, process_entry *entry)
{
    snapshot *s = find(handle);

    if (s == NULL)
        return 0;
    s->next = 0;
    return Process32Next(handle, entry);
}

int CloseHandle(int handle)
{
    snapshot *s = find(handle);

    if (s == NULL)
        return 0;
    free(s->pids);
    free(s->names);
    free(s);
    snapshots[handle - 1] = NULL;
    return 1;
}
