/*
 * Stand-in for the missing native Dlls\OTMain2020.dll, written for this project: the two
 * conversions between IEEE singles and the 4-byte Microsoft Binary Format (MBF) singles of
 * MetaStock and CSI files that 086_CyleZa declares (CVSByteArray, MKSByteArray).
 *
 * MBF single, little-endian: bytes 0-2 the mantissa (bit 7 of byte 2 the sign), byte 3 the
 * exponent biased by 129 (0 means zero). IEEE single: sign, 8-bit exponent biased by 127, 23-bit
 * mantissa. The mantissas match; the exponents differ by 2.
 */
#include <string.h>

#define EXPORT __attribute__((visibility("default")))

EXPORT float CVSByteArray(const unsigned char *mbf)
{
    unsigned char ieee[4];
    float f;
    if (mbf[3] < 2) return 0.0f; /* zero (or below IEEE's range) */
    unsigned int exp = mbf[3] - 2;
    ieee[0] = mbf[0];
    ieee[1] = mbf[1];
    ieee[2] = (unsigned char)((mbf[2] & 0x7F) | ((exp & 1) << 7));
    ieee[3] = (unsigned char)((mbf[2] & 0x80) | (exp >> 1));
    memcpy(&f, ieee, 4);
    return f;
}

EXPORT void MKSByteArray(float x, unsigned char *mbf)
{
    unsigned char ieee[4];
    memcpy(ieee, &x, 4);
    unsigned int exp = ((ieee[3] & 0x7F) << 1) | (ieee[2] >> 7);
    if (exp == 0) { memset(mbf, 0, 4); return; } /* zero and denormals */
    if (exp > 253) exp = 253;                      /* MBF's largest exponent */
    mbf[0] = ieee[0];
    mbf[1] = ieee[1];
    mbf[2] = (unsigned char)((ieee[3] & 0x80) | (ieee[2] & 0x7F));
    mbf[3] = (unsigned char)(exp + 2);
}
