/* Stand-in for XInput9_1_0.dll's XInputGetState on Linux, for tests under Mono.
   Pad N's state is read from $XINPUT_PAD_DIR/padN.txt: seven decimal integers
   (buttons, left trigger, right trigger, LX, LY, RX, RY). */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define ERROR_DEVICE_NOT_CONNECTED 1167u

typedef struct {
    uint16_t wButtons;
    uint8_t bLeftTrigger;
    uint8_t bRightTrigger;
    int16_t sThumbLX;
    int16_t sThumbLY;
    int16_t sThumbRX;
    int16_t sThumbRY;
} XINPUT_GAMEPAD;

typedef struct {
    uint32_t dwPacketNumber;
    XINPUT_GAMEPAD Gamepad;
} XINPUT_STATE;

static XINPUT_GAMEPAD last_pad[4];
static uint32_t packet[4];

uint32_t XInputGetState(uint32_t dwUserIndex, XINPUT_STATE *pState)
{
    const char *dir;
    char path[4096];
    FILE *f;
    long v[7];
    XINPUT_GAMEPAD g;
    int n;

    if (dwUserIndex > 3)
        return ERROR_DEVICE_NOT_CONNECTED;
    dir = getenv("XINPUT_PAD_DIR");
    if (!dir)
        return ERROR_DEVICE_NOT_CONNECTED;
    snprintf(path, sizeof path, "%s/pad%u.txt", dir, (unsigned)dwUserIndex);
    f = fopen(path, "r");
    if (!f)
        return ERROR_DEVICE_NOT_CONNECTED;
    n = fscanf(f, "%ld %ld %ld %ld %ld %ld %ld",
               &v[0], &v[1], &v[2], &v[3], &v[4], &v[5], &v[6]);
    fclose(f);
    if (n != 7)
        return ERROR_DEVICE_NOT_CONNECTED;

    memset(&g, 0, sizeof g);
    g.wButtons = (uint16_t)v[0];
    g.bLeftTrigger = (uint8_t)v[1];
    g.bRightTrigger = (uint8_t)v[2];
    g.sThumbLX = (int16_t)v[3];
    g.sThumbLY = (int16_t)v[4];
    g.sThumbRX = (int16_t)v[5];
    g.sThumbRY = (int16_t)v[6];

    if (packet[dwUserIndex] == 0 ||
        memcmp(&g, &last_pad[dwUserIndex], sizeof g) != 0) {
        packet[dwUserIndex]++;
        last_pad[dwUserIndex] = g;
    }
    if (pState) {
        pState->dwPacketNumber = packet[dwUserIndex];
        pState->Gamepad = g;
    }
    return 0;
}
