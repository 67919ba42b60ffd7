/*
 * Stand-in for the device's coredll.dll (Windows CE), the native library the programs call through
 * Declare/DllImport. Built by the solution's build into libcoredll.so and found by Mono through the
 * dllmap lines of each program's .exe.config. Only the functions the code calls; each does the plain
 * work its callers expect on Linux. Strings arrive as UTF-8 (the callers marshal them as Ansi).
 */
#define _GNU_SOURCE
#include <ctype.h>
#include <dirent.h>
#include <limits.h>
#include <signal.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/types.h>
#include <sys/wait.h>
#include <time.h>
#include <unistd.h>

static __thread int last_error;

int GetLastError(void) { return last_error; }
int CloseHandle(intptr_t handle) { (void)handle; return 1; }

/* ---------- processes ---------- */

static int ends_with_exe(const char *p)
{
    size_t n = strlen(p);
    return n > 4 && strcasecmp(p + n - 4, ".exe") == 0;
}

/* Turns the device path into one on this machine: backslashes become slashes. */
static void local_path(const char *in, char *out, size_t size)
{
    size_t i;
    for (i = 0; in[i] && i + 1 < size; i++)
        out[i] = in[i] == '\\' ? '/' : in[i];
    out[i] = 0;
}

/* The device runs one instance of a program: is a process of this machine already running it? */
static int already_running(const char *exe)
{
    char want[PATH_MAX], got[PATH_MAX], file[PATH_MAX], args[4096];
    DIR *proc;
    struct dirent *d;
    int found = 0;
    if (!realpath(exe, want))
        return 0;
    if (!(proc = opendir("/proc")))
        return 0;
    while (!found && (d = readdir(proc))) {
        FILE *f;
        size_t n, i;
        if (!isdigit((unsigned char)d->d_name[0]) || atoi(d->d_name) == getpid())
            continue;
        snprintf(file, sizeof file, "/proc/%s/cmdline", d->d_name);
        if (!(f = fopen(file, "r")))
            continue;
        n = fread(args, 1, sizeof args - 1, f);
        fclose(f);
        args[n] = 0;
        /* A relative argument is that process's own: resolved against its working folder. */
        for (i = 0; i < n; i += strlen(args + i) + 1) {
            snprintf(file, sizeof file, "/proc/%s/cwd/%s", d->d_name, args + i);
            if (ends_with_exe(args + i) && realpath(args[i] == '/' ? args + i : file, got) && strcmp(got, want) == 0)
                found = 1;
        }
    }
    closedir(proc);
    return found;
}

/* Starts a .exe of this project under Mono; a device program (a browser, a media player) is not
 * started and the call fails. The process id goes in the first field of the process information. */
int CreateProcess(const char *image, const char *cmdline, void *pa, void *ta, int inherit, int flags,
                  void *env, void *dir, void *si, int32_t *pi)
{
    char exe[PATH_MAX];
    pid_t child, pid;
    int fds[2];
    (void)pa; (void)ta; (void)inherit; (void)flags; (void)env; (void)dir; (void)si;
    if (!image || !ends_with_exe(image)) { last_error = 2; return 0; }
    local_path(image, exe, sizeof exe);
    if (access(exe, R_OK) != 0) {
        /* A device program (a browser, a player) can't be started here: the request is recorded in
         * the file COREDLL_PROCESS_LOG names, so a try can read what was asked for. */
        const char *logname = getenv("COREDLL_PROCESS_LOG");
        FILE *log = logname && *logname ? fopen(logname, "a") : NULL;
        if (log) {
            fprintf(log, "%s %s\n", image, cmdline && (uintptr_t)cmdline > 4096 ? cmdline : "");
            fclose(log);
        }
        last_error = 2;
        return 0;
    }
    if (already_running(exe)) return 1;
    if (pipe(fds) != 0) { last_error = 8; return 0; }
    child = fork();
    if (child == 0) {
        /* The grandchild runs the program, so the caller never has to reap it. */
        pid_t grandchild = fork();
        if (grandchild == 0) {
            close(fds[0]);
            close(fds[1]);
            setsid();
            if (cmdline && (uintptr_t)cmdline > 4096 && *cmdline)
                execlp("mono", "mono", exe, cmdline, (char *)NULL);
            else
                execlp("mono", "mono", exe, (char *)NULL);
            _exit(127);
        }
        write(fds[1], &grandchild, sizeof grandchild);
        _exit(0);
    }
    close(fds[1]);
    pid = -1;
    if (child > 0) {
        read(fds[0], &pid, sizeof pid);
        waitpid(child, NULL, 0);
    }
    close(fds[0]);
    if (pid <= 0) { last_error = 8; return 0; }
    if (pi) pi[0] = pid;
    return 1;
}

/* Waits for a process this stand-in started (its handle is its id). 0 when it ended, 0x102 on time-out. */
int WaitForSingleObject(intptr_t handle, int ms)
{
    int waited = 0;
    while (handle > 0 && kill((pid_t)handle, 0) == 0) {
        if (ms >= 0 && waited >= ms) return 0x102;
        usleep(10000);
        waited += 10;
    }
    return 0;
}

/* ---------- power ---------- */

typedef struct {
    uint8_t ACLineStatus, BatteryFlag, BatteryLifePercent, Reserved1;
    uint32_t BatteryLifeTime, BatteryFullLifeTime;
    uint8_t Reserved2, BackupBatteryFlag, BackupBatteryLifePercent, Reserved3;
    uint32_t BackupBatteryLifeTime, BackupBatteryFullLifeTime;
} SYSTEM_POWER_STATUS_EX;

typedef struct {
    SYSTEM_POWER_STATUS_EX ex;
    uint32_t BatteryVoltage, BatteryCurrent, BatteryAverageCurrent, BatteryAverageInterval,
             BatterymAHourConsumed, BatteryTemperature, BackupBatteryVoltage;
    uint8_t BatteryChemistry;
} SYSTEM_POWER_STATUS_EX2;

static int read_line(const char *dir, const char *name, const char *file, char *out, size_t size)
{
    char path[PATH_MAX];
    FILE *f;
    snprintf(path, sizeof path, "%s/%s/%s", dir, name, file);
    if (!(f = fopen(path, "r"))) return 0;
    if (!fgets(out, (int)size, f)) out[0] = 0;
    fclose(f);
    out[strcspn(out, "\n")] = 0;
    return 1;
}

/* Reads the Linux power-supply class (COREDLL_POWER_SUPPLY names another folder of the same shape):
 * AC line from a Mains supply's "online", battery from a Battery supply's "capacity" and "status".
 * With no battery the device's "unknown" values stand (255, flag 0xFF). */
static void power_status(SYSTEM_POWER_STATUS_EX *s, uint32_t *voltage, uint32_t *current, uint32_t *temp)
{
    const char *dir = getenv("COREDLL_POWER_SUPPLY");
    char type[64], value[64];
    DIR *d;
    struct dirent *e;
    int ac = -1;
    memset(s, 0, sizeof *s);
    s->ACLineStatus = 255;
    s->BatteryFlag = 255;
    s->BatteryLifePercent = 255;
    s->BatteryLifeTime = s->BatteryFullLifeTime = 0xFFFFFFFF;
    s->BackupBatteryFlag = 255;
    s->BackupBatteryLifePercent = 255;
    s->BackupBatteryLifeTime = s->BackupBatteryFullLifeTime = 0xFFFFFFFF;
    if (!dir || !*dir) dir = "/sys/class/power_supply";
    if (!(d = opendir(dir))) return;
    while ((e = readdir(d))) {
        if (e->d_name[0] == '.' || !read_line(dir, e->d_name, "type", type, sizeof type)) continue;
        if (strcasecmp(type, "Mains") == 0 && read_line(dir, e->d_name, "online", value, sizeof value)) {
            if (atoi(value)) ac = 1; else if (ac < 0) ac = 0;
        } else if (strcasecmp(type, "Battery") == 0 && read_line(dir, e->d_name, "capacity", value, sizeof value)) {
            int pct = atoi(value);
            s->BatteryLifePercent = (uint8_t)pct;
            s->BatteryFlag = pct > 66 ? 1 : pct > 33 ? 0 : pct > 5 ? 2 : 4; /* high, -, low, critical */
            if (read_line(dir, e->d_name, "status", value, sizeof value) && strcasecmp(value, "Charging") == 0)
                s->BatteryFlag |= 8;
            if (voltage && read_line(dir, e->d_name, "voltage_now", value, sizeof value)) *voltage = (uint32_t)(atol(value) / 1000);
            if (current && read_line(dir, e->d_name, "current_now", value, sizeof value)) *current = (uint32_t)(atol(value) / 1000);
            if (temp && read_line(dir, e->d_name, "temp", value, sizeof value)) *temp = (uint32_t)atol(value);
        }
    }
    closedir(d);
    if (ac >= 0) s->ACLineStatus = (uint8_t)ac;
}

int GetSystemPowerStatusEx(SYSTEM_POWER_STATUS_EX *s, int update)
{
    (void)update;
    if (!s) return 0;
    power_status(s, NULL, NULL, NULL);
    return 1;
}

/* Returns the number of bytes it filled, as the device does. */
int GetSystemPowerStatusEx2(SYSTEM_POWER_STATUS_EX2 *s, uint32_t len, int update)
{
    SYSTEM_POWER_STATUS_EX2 full;
    (void)update;
    if (!s) return 0;
    memset(&full, 0, sizeof full);
    power_status(&full.ex, &full.BatteryVoltage, &full.BatteryCurrent, &full.BatteryTemperature);
    full.BatteryChemistry = 255;
    if (len > sizeof full) len = sizeof full;
    memcpy(s, &full, len);
    return (int)len;
}

/* ---------- windows ---------- */

/* Window handles of the device are not reachable here: the calls that look one up find none, and
 * messages to it are not delivered. */
intptr_t GetCapture(void) { return 0; }
intptr_t GetFocus(void) { return 0; }
intptr_t GetWindow(intptr_t hwnd, int cmd) { (void)hwnd; (void)cmd; return 0; }
int SendMessage(intptr_t hwnd, unsigned msg, uintptr_t w, intptr_t l) { (void)hwnd; (void)msg; (void)w; (void)l; return 0; }
int SetForegroundWindow(intptr_t hwnd) { (void)hwnd; return 0; }

/* ---------- time ---------- */

int QueryPerformanceFrequency(int64_t *freq) { if (!freq) return 0; *freq = 1000000000LL; return 1; }
int QueryPerformanceCounter(int64_t *count)
{
    struct timespec ts;
    if (!count) return 0;
    clock_gettime(CLOCK_MONOTONIC, &ts);
    *count = (int64_t)ts.tv_sec * 1000000000LL + ts.tv_nsec;
    return 1;
}

/* ---------- sound ---------- */

#define SND_MEMORY 0x0004
#define SND_FILENAME 0x00020000

/* This machine has no speaker: a sound that can be played (a readable file, or a RIFF image in memory)
 * counts as played; no sound at all stops the current one. */
static int playable(const void *sound, unsigned flags)
{
    char path[PATH_MAX];
    if (!sound) return 1;
    if (flags & SND_MEMORY) return memcmp(sound, "RIFF", 4) == 0;
    if (!*(const char *)sound) return 1;
    local_path((const char *)sound, path, sizeof path);
    return access(path, R_OK) == 0;
}

int PlaySound(const void *sound, intptr_t module, unsigned flags)
{
    (void)module;
    if (playable(sound, flags)) return 1;
    last_error = 2;
    return 0;
}

int sndPlaySoundW(const void *sound, unsigned flags) { return PlaySound(sound, 0, flags & SND_MEMORY); }

/* ---------- shell and device ---------- */

int SetWindowPos(intptr_t hwnd, intptr_t after, int x, int y, int cx, int cy, unsigned flags)
{
    (void)hwnd; (void)after; (void)x; (void)y; (void)cx; (void)cy; (void)flags;
    return 0;
}
intptr_t FindWindow(const char *cls, const char *title) { (void)cls; (void)title; return 0; }
int ShowWindow(intptr_t hwnd, int cmd) { (void)hwnd; (void)cmd; return 0; }
/* The soft input panel: there is none here. */
int SipShowIM(unsigned flags) { (void)flags; return 1; }

/* The backlight: a power requirement on "BKL1:" is granted and released; there is no light to hold. */
intptr_t SetPowerRequirement(const void *device, int state, unsigned flags, const void *system, unsigned sflags)
{
    (void)device; (void)state; (void)flags; (void)system; (void)sflags;
    return 1;
}
int ReleasePowerRequirement(intptr_t handle) { (void)handle; return 0; }

#define IOCTL_HAL_GET_DEVICEID 0x01010054

/* IOCTL_HAL_GET_DEVICEID fills a DEVICE_ID: size, preset id offset/length, platform id offset/length,
 * then the bytes, taken from this machine's id (/etc/machine-id). Too small a buffer gets the size
 * needed in its first field and fails, as on the device. */
int KernelIoControl(unsigned code, void *in, unsigned inSize, void *out, unsigned outSize, unsigned *returned)
{
    unsigned char id[32];
    char hex[80] = "";
    uint32_t *head = (uint32_t *)out;
    unsigned need = 20 + sizeof id, i;
    FILE *f;
    (void)in; (void)inSize;
    if (code != IOCTL_HAL_GET_DEVICEID) { last_error = 50; return 0; }
    if (!out || outSize < need) {
        if (out && outSize >= 4) head[0] = need;
        last_error = 122;
        return 0;
    }
    if ((f = fopen("/etc/machine-id", "r"))) { if (!fgets(hex, sizeof hex, f)) hex[0] = 0; fclose(f); }
    for (i = 0; i < sizeof id; i++)
        id[i] = hex[i] ? (unsigned char)hex[i] : (unsigned char)('0' + i % 10);
    head[0] = need;
    head[1] = 20; head[2] = 16;                 /* preset id */
    head[3] = 36; head[4] = 16;                 /* platform id */
    memcpy((char *)out + 20, id, sizeof id);
    if (returned) *returned = need;
    return 1;
}
