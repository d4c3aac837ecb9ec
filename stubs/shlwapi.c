/* Stand-in for shlwapi.dll's StrCmpLogicalW on Linux, for tests under Mono.
   Natural sort order on NUL-terminated UTF-16 strings: case-insensitive,
   digit runs compared by numeric value. */
#include <stdint.h>

static int is_digit(uint16_t c)
{
    return c >= '0' && c <= '9';
}

static uint16_t fold(uint16_t c)
{
    if (c >= 'A' && c <= 'Z')
        return c + 32;
    if (c >= 0xC0 && c <= 0xDE && c != 0xD7)
        return c + 32;
    return c;
}

int32_t StrCmpLogicalW(const uint16_t *psz1, const uint16_t *psz2)
{
    const uint16_t *a = psz1, *b = psz2;

    if (a == b)
        return 0;
    if (!a)
        return -1;
    if (!b)
        return 1;

    while (*a && *b) {
        if (is_digit(*a) && is_digit(*b)) {
            const uint16_t *ea, *eb;
            long la, lb, i;

            while (*a == '0' && is_digit(a[1]))
                a++;
            while (*b == '0' && is_digit(b[1]))
                b++;
            for (ea = a; is_digit(*ea); ea++)
                ;
            for (eb = b; is_digit(*eb); eb++)
                ;
            la = ea - a;
            lb = eb - b;
            if (la != lb)
                return la < lb ? -1 : 1;
            for (i = 0; i < la; i++)
                if (a[i] != b[i])
                    return a[i] < b[i] ? -1 : 1;
            a = ea;
            b = eb;
        } else if (is_digit(*a)) {
            return -1;
        } else if (is_digit(*b)) {
            return 1;
        } else {
            uint16_t ca = fold(*a), cb = fold(*b);
            if (ca != cb)
                return ca < cb ? -1 : 1;
            a++;
            b++;
        }
    }
    if (*a)
        return 1;
    if (*b)
        return -1;
    return 0;
}
