/* Stand-in for user32.dll's SendInput/RegisterHotKey/UnregisterHotKey on Linux,
   for tests under Mono. SendInput logs each record to the file named by
   SENDINPUT_LOG; hotkeys are kept in a small in-process table. */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>

typedef struct {
    int32_t dx;
    int32_t dy;
    uint32_t mouseData;
    uint32_t dwFlags;
    uint32_t time;
    uintptr_t dwExtraInfo;
} MOUSEINPUT;

typedef struct {
    uint16_t wVk;
    uint16_t wScan;
    uint32_t dwFlags;
    uint32_t time;
    uintptr_t dwExtraInfo;
} KEYBDINPUT;

typedef struct {
    uint32_t type;
    union {
        MOUSEINPUT mi;
        KEYBDINPUT ki;
    } u;
} INPUT;

uint32_t SendInput(uint32_t nInputs, INPUT *pInputs, int32_t cbSize)
{
    const char *path;
    FILE *f = NULL;
    uint32_t i;

    if (cbSize != (int32_t)sizeof(INPUT))
        return 0;
    path = getenv("SENDINPUT_LOG");
    if (path && *path)
        f = fopen(path, "a");
    if (f && pInputs) {
        for (i = 0; i < nInputs; i++) {
            const INPUT *in = &pInputs[i];
            if (in->type == 0)
                fprintf(f, "mouse dx=%d dy=%d data=%d flags=%u\n",
                        (int)in->u.mi.dx, (int)in->u.mi.dy,
                        (int)(int32_t)in->u.mi.mouseData,
                        (unsigned)in->u.mi.dwFlags);
            else if (in->type == 1)
                fprintf(f, "keyboard vk=%u scan=%u flags=%u\n",
                        (unsigned)in->u.ki.wVk, (unsigned)in->u.ki.wScan,
                        (unsigned)in->u.ki.dwFlags);
            else
                fprintf(f, "hardware\n");
        }
    }
    if (f)
        fclose(f);
    return nInputs;
}

#define MAX_HOTKEYS 64
#define MOD_NOREPEAT 0x4000u

typedef struct {
    int used;
    void *hWnd;
    int32_t id;
    uint32_t mods;
    uint32_t vk;
} HOTKEY;

static HOTKEY hotkeys[MAX_HOTKEYS];

int32_t RegisterHotKey(void *hWnd, int32_t id, uint32_t fsModifiers, uint32_t vk)
{
    int i, free_slot = -1;
    uint32_t mods = fsModifiers & ~MOD_NOREPEAT;

    for (i = 0; i < MAX_HOTKEYS; i++) {
        if (!hotkeys[i].used) {
            if (free_slot < 0)
                free_slot = i;
            continue;
        }
        if (hotkeys[i].vk == vk && hotkeys[i].mods == mods)
            return 0;
        if (hotkeys[i].hWnd == hWnd && hotkeys[i].id == id)
            return 0;
    }
    if (free_slot < 0)
        return 0;
    hotkeys[free_slot].used = 1;
    hotkeys[free_slot].hWnd = hWnd;
    hotkeys[free_slot].id = id;
    hotkeys[free_slot].mods = mods;
    hotkeys[free_slot].vk = vk;
    return 1;
}

int32_t UnregisterHotKey(void *hWnd, int32_t id)
{
    int i;

    for (i = 0; i < MAX_HOTKEYS; i++) {
        if (hotkeys[i].used && hotkeys[i].hWnd == hWnd && hotkeys[i].id == id) {
            hotkeys[i].used = 0;
            return 1;
        }
    }
    return 0;
}
