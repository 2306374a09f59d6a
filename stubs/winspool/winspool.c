/*
 * Stand-in for the Windows spooler calls (winspool.drv) that the Controller and the service reach, for Mono on
 * Linux: Mono loads libwinspool.drv.so from the program's folder for DllImport("winspool.drv").
 * It answers for the print queues CUPS knows: GetPrinter (level 2) describes the CUPS queue,
 * DeviceCapabilities answers the simple yes/no and count queries, and a RAW document
 * (StartDocPrinter/WritePrinter/EndDocPrinter) is handed to the queue as a CUPS raw job.
 *
 * Strings: Mono marshals CharSet.Auto and Ansi strings as UTF-8 on Linux, so all strings here
 * are char *, and Declare Auto names resolve to the plain exports (OpenPrinter, GetPrinter,
 * DeviceCapabilities); the ExactSpelling ones are exported as named (OpenPrinterA,
 * StartDocPrinterA). Failures return 0 (or -1 for DeviceCapabilities) and leave a Win32 error
 * code in errno, which Mono hands back as Marshal.GetLastWin32Error.
 */
#include <cups/cups.h>
#include <errno.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

#define ERROR_GEN_FAILURE 31
#define ERROR_NOT_SUPPORTED 50
#define ERROR_INVALID_HANDLE 6
#define ERROR_INSUFFICIENT_BUFFER 122
#define ERROR_INVALID_LEVEL 124
#define ERROR_INVALID_PRINTER_NAME 1801

#define PRINTER_ATTRIBUTE_DEFAULT 0x4
#define PRINTER_ATTRIBUTE_SHARED 0x8
#define PRINTER_ATTRIBUTE_LOCAL 0x40
#define PRINTER_STATUS_PAUSED 0x1
#define PRINTER_STATUS_PRINTING 0x400

#define DC_DUPLEX 7
#define DC_ORIENTATION 17
#define DC_COPIES 18
#define DC_COLLATE 22
#define DC_COLORDEVICE 32

/* PRINTER_INFO_2 as the service's PrinterInterOp.PRINTER_INFO_2 marshals it (LPTStr = char * here). */
typedef struct {
    char *pServerName, *pPrinterName, *pShareName, *pPortName, *pDriverName, *pComment, *pLocation;
    void *pDevMode;
    char *pSepFile, *pPrintProcessor, *pDatatype, *pParameters;
    void *pSecurityDescriptor;
    uint32_t Attributes, Priority, DefaultPriority, StartTime, UntilTime, Status, cJobs, AveragePPM;
} PRINTER_INFO_2;

/* DOC_INFO_1 as RawPrinterHelper.DOCINFOA marshals it. */
typedef struct {
    char *pDocName, *pOutputFile, *pDatatype;
} DOC_INFO_1;

/* The handle OpenPrinter gives out: the queue and the job of the document being written. */
typedef struct {
    char *name;
    int job_id;
} PRINTER_HANDLE;

static int fail(int code)
{
    errno = code;
    return 0;
}

static int open_printer(const char *name, void **handle)
{
    cups_dest_t *dest;
    PRINTER_HANDLE *h;

    if (handle == NULL)
        return fail(ERROR_GEN_FAILURE);
    *handle = NULL;
    if (name == NULL || (dest = cupsGetNamedDest(CUPS_HTTP_DEFAULT, name, NULL)) == NULL)
        return fail(ERROR_INVALID_PRINTER_NAME);
    cupsFreeDests(1, dest);
    h = calloc(1, sizeof(PRINTER_HANDLE));
    h->name = strdup(name);
    *handle = h;
    return 1;
}

/* The third argument (PRINTER_DEFAULTS) is not used: the queue's own defaults apply. */
int OpenPrinter(const char *pPrinterName, void **phPrinter, const void *pDefault)
{
    return open_printer(pPrinterName, phPrinter);
}

int OpenPrinterA(const char *pPrinterName, void **phPrinter, const void *pDefault)
{
    return open_printer(pPrinterName, phPrinter);
}

int ClosePrinter(void *hPrinter)
{
    PRINTER_HANDLE *h = hPrinter;

    if (h == NULL)
        return fail(ERROR_INVALID_HANDLE);
    if (h->job_id)
        cupsCancelJob2(CUPS_HTTP_DEFAULT, h->name, h->job_id, 0);
    free(h->name);
    free(h);
    return 1;
}

/* Copies s behind the structure at *next; NULL stays NULL. */
static char *put_string(const char *s, char **next)
{
    char *p;

    if (s == NULL)
        return NULL;
    p = *next;
    strcpy(p, s);
    *next += strlen(s) + 1;
    return p;
}

int GetPrinter(void *hPrinter, int Level, void *pPrinter, int cbBuf, int *pcbNeeded)
{
    PRINTER_HANDLE *h = hPrinter;
    cups_dest_t *dest;
    cups_job_t *jobs;
    PRINTER_INFO_2 *info = pPrinter;
    const char *strings[7];
    const char *state;
    char *next;
    size_t needed = sizeof(PRINTER_INFO_2);
    int i, cjobs;

    if (h == NULL)
        return fail(ERROR_INVALID_HANDLE);
    if (Level != 2)
        return fail(ERROR_INVALID_LEVEL);
    if ((dest = cupsGetNamedDest(CUPS_HTTP_DEFAULT, h->name, NULL)) == NULL)
        return fail(ERROR_INVALID_PRINTER_NAME);

    strings[0] = dest->name;
    strings[1] = cupsGetOption("device-uri", dest->num_options, dest->options);
    strings[2] = cupsGetOption("printer-make-and-model", dest->num_options, dest->options);
    strings[3] = cupsGetOption("printer-info", dest->num_options, dest->options);
    strings[4] = cupsGetOption("printer-location", dest->num_options, dest->options);
    strings[5] = "winprint";
    strings[6] = "RAW";
    for (i = 0; i < 7; i++)
        if (strings[i] != NULL)
            needed += strlen(strings[i]) + 1;
    if (pcbNeeded != NULL)
        *pcbNeeded = (int)needed;
    if (pPrinter == NULL || cbBuf < (int)needed) {
        cupsFreeDests(1, dest);
        return fail(ERROR_INSUFFICIENT_BUFFER);
    }

    memset(info, 0, sizeof(PRINTER_INFO_2));
    next = (char *)pPrinter + sizeof(PRINTER_INFO_2);
    info->pPrinterName = put_string(strings[0], &next);
    info->pPortName = put_string(strings[1], &next);
    info->pDriverName = put_string(strings[2], &next);
    info->pComment = put_string(strings[3], &next);
    info->pLocation = put_string(strings[4], &next);
    info->pPrintProcessor = put_string(strings[5], &next);
    info->pDatatype = put_string(strings[6], &next);
    info->Attributes = PRINTER_ATTRIBUTE_LOCAL;
    if (dest->is_default)
        info->Attributes |= PRINTER_ATTRIBUTE_DEFAULT;
    if (strcmp(cupsGetOption("printer-is-shared", dest->num_options, dest->options) ?: "", "true") == 0) {
        info->Attributes |= PRINTER_ATTRIBUTE_SHARED;
        info->pShareName = info->pPrinterName;
    }
    info->Priority = 1;
    state = cupsGetOption("printer-state", dest->num_options, dest->options);
    if (state != NULL && strcmp(state, "4") == 0)
        info->Status = PRINTER_STATUS_PRINTING;
    else if (state != NULL && strcmp(state, "5") == 0)
        info->Status = PRINTER_STATUS_PAUSED;
    cjobs = cupsGetJobs2(CUPS_HTTP_DEFAULT, &jobs, dest->name, 0, CUPS_WHICHJOBS_ACTIVE);
    if (cjobs > 0) {
        info->cJobs = (uint32_t)cjobs;
        cupsFreeJobs(cjobs, jobs);
    }
    cupsFreeDests(1, dest);
    return 1;
}

/* Answers the yes/no and count queries; the list queries (papers, bins, ...) are not served. */
int DeviceCapabilities(const char *pDevice, const char *pPort, short fwCapability, void *pOutput, const void *pDevMode)
{
    cups_dest_t *dest;
    cups_dinfo_t *dinfo;
    int result;

    if (pDevice == NULL || (dest = cupsGetNamedDest(CUPS_HTTP_DEFAULT, pDevice, NULL)) == NULL) {
        errno = ERROR_INVALID_PRINTER_NAME;
        return -1;
    }
    dinfo = cupsCopyDestInfo(CUPS_HTTP_DEFAULT, dest);
    switch (fwCapability) {
    case DC_DUPLEX:
        result = cupsCheckDestSupported(CUPS_HTTP_DEFAULT, dest, dinfo, "sides", "two-sided-long-edge");
        break;
    case DC_ORIENTATION:
        result = 90;
        break;
    case DC_COPIES:
        result = 999;
        break;
    case DC_COLLATE:
        result = 1;
        break;
    case DC_COLORDEVICE:
        result = cupsCheckDestSupported(CUPS_HTTP_DEFAULT, dest, dinfo, "print-color-mode", "color");
        break;
    default:
        errno = ERROR_NOT_SUPPORTED;
        result = -1;
    }
    cupsFreeDestInfo(dinfo);
    cupsFreeDests(1, dest);
    return result;
}

/* Starts a CUPS job for the document; its data goes to the queue as it is (raw). */
int StartDocPrinterA(void *hPrinter, int Level, const DOC_INFO_1 *pDocInfo)
{
    PRINTER_HANDLE *h = hPrinter;
    const char *title = pDocInfo != NULL && pDocInfo->pDocName != NULL ? pDocInfo->pDocName : "Document";

    if (h == NULL || h->job_id)
        return fail(ERROR_INVALID_HANDLE);
    if (Level != 1)
        return fail(ERROR_INVALID_LEVEL);
    h->job_id = cupsCreateJob(CUPS_HTTP_DEFAULT, h->name, title, 0, NULL);
    if (h->job_id == 0)
        return fail(ERROR_GEN_FAILURE);
    if (cupsStartDocument(CUPS_HTTP_DEFAULT, h->name, h->job_id, title, CUPS_FORMAT_RAW, 1) != HTTP_STATUS_CONTINUE) {
        cupsCancelJob2(CUPS_HTTP_DEFAULT, h->name, h->job_id, 0);
        h->job_id = 0;
        return fail(ERROR_GEN_FAILURE);
    }
    return h->job_id;
}

int StartPagePrinter(void *hPrinter)
{
    return hPrinter != NULL ? 1 : fail(ERROR_INVALID_HANDLE);
}

int EndPagePrinter(void *hPrinter)
{
    return hPrinter != NULL ? 1 : fail(ERROR_INVALID_HANDLE);
}

int WritePrinter(void *hPrinter, const void *pBuf, int cbBuf, int *pcWritten)
{
    PRINTER_HANDLE *h = hPrinter;

    if (pcWritten != NULL)
        *pcWritten = 0;
    if (h == NULL || h->job_id == 0)
        return fail(ERROR_INVALID_HANDLE);
    if (cupsWriteRequestData(CUPS_HTTP_DEFAULT, pBuf, (size_t)cbBuf) != HTTP_STATUS_CONTINUE)
        return fail(ERROR_GEN_FAILURE);
    if (pcWritten != NULL)
        *pcWritten = cbBuf;
    return 1;
}

int EndDocPrinter(void *hPrinter)
{
    PRINTER_HANDLE *h = hPrinter;
    ipp_status_t status;

    if (h == NULL || h->job_id == 0)
        return fail(ERROR_INVALID_HANDLE);
    status = cupsFinishDocument(CUPS_HTTP_DEFAULT, h->name);
    h->job_id = 0;
    return status <= IPP_STATUS_OK_EVENTS_COMPLETE ? 1 : fail(ERROR_GEN_FAILURE);
}
