/* Stand-in for OMRAPI.dll, the older Sekonic OMR scanner interface, of which 026 calls only the
 * barcode reader unit setting. The device is present when the folder named by the SCANNER_HOPPER
 * environment variable exists (see stubs/SkDvSrSeries). */
#include <stdlib.h>
#include <sys/stat.h>

static int barcode_unit;

static int device_present(void)
{
    struct stat st;
    const char *h = getenv("SCANNER_HOPPER");
    return h && stat(h, &st) == 0 && S_ISDIR(st.st_mode);
}

/* The unit's setting, 0 off or 1 on; -1 when the device can't be reached. */
int OMR_GetBarcodeReaderUnit(void) { return device_present() ? barcode_unit : -1; }

/* Answers 1 when the setting was taken. */
int OMR_SetBarcodeReaderUnit(int directive)
{
    if (!device_present() || directive < 0 || directive > 1) return 0;
    barcode_unit = directive;
    return 1;
}
