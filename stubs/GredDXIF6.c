/* Stand-in for the Windows DLL GredDXIF6.DLL, written from its callers in 001 and 002 (not the
   original). Only the routines that a job calls. Arguments come by reference (VB Declare ByRef);
   arrays start at the VB element passed, so index 0 here is the caller's element (1). */
#include <stdint.h>
#include <math.h>

/* Full scale +-10 V over the Int16 range, as ACQ_Sweep.Data_GetValue scales raw counts. */
#define VOLTS_PER_COUNT (10.0f / 32768.0f)

void ConvInt2ToReal(const int *n, const int16_t *j2, float *v)
{
    for (int i = 0; i < *n; i++) v[i] = j2[i] * VOLTS_PER_COUNT;
}

void ConvRealToInt2(const int *n, int16_t *j2, const float *v)
{
    for (int i = 0; i < *n; i++) {
        float c = roundf(v[i] / VOLTS_PER_COUNT);
        j2[i] = c > 32767.0f ? 32767 : c < -32768.0f ? -32768 : (int16_t)c;
    }
}

/* Largest |sample|; -32768 counts as 32767 so the result fits an Int16. */
void VMaxInt2(int16_t *max, const int *n, const int16_t *j2)
{
    int m = 0;
    for (int i = 0; i < *n; i++) {
        int a = j2[i] < 0 ? -j2[i] : j2[i];
        if (a > 32767) a = 32767;
        if (a > m) m = a;
    }
    *max = (int16_t)m;
}
