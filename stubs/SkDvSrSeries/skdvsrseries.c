/* Stand-in for SkDvSrSeries.dll, the driver of the Sekonic SR-3500/6500/8000 Hybrid OMR
 * scanners, which are devices and not in the repository. It answers the entry points that 026's
 * Sekonic driver calls, with the return codes it checks, and feeds sheets from a folder the run
 * prepares: the folder named by the SCANNER_HOPPER environment variable (no folder: no device,
 * SkDv_OpenSingle answers SKIO_STS_NONE_DEVICE). Each "*.sheet" text file in it, in name order,
 * is one sheet:
 *     front            rows of mark levels (0-15) follow, one row a line, separated by spaces
 *     back             the same for the back side (read when back-side reading is set)
 *     barcode TEXT     a barcode printed on the sheet
 *     image front F    the page image of a side, copied where the caller saves it
 * An ejected sheet's file moves into the folder's "accept" subfolder, a rejected one's into
 * "reject". Single sheets: SkDv_ReqScanForm feeds one, or answers "hopper empty" (&H20028880).
 * Continuous feed: with a callback registered (SR-8000) a thread feeds every sheet and calls it;
 * otherwise each SkDv_PollingPrintEject feeds one sheet and calls the callback on the caller's
 * thread. The callback's reject, stop and print answers are applied, and each sheet is then
 * queued as done data until the caller has taken it. Printed text is written to standard
 * output. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <dirent.h>
#include <pthread.h>
#include <sys/stat.h>

#define MAX_ROWS 155
#define MAX_COLS 48
#define MAX_BARCODES 20
#define PATH_LEN 4096

#define STS_SUCCESS 0
#define STS_NONE_DEVICE 0x20200002
#define STS_HANDLE_ERR 0x20311001
#define STS_PARAM_ERR 0x20311010
#define STS_NO_DATA 0x20311100
#define STS_PAPER_JAM 0x20020880
#define STS_HOPPER_EMPTY 0x20028880
#define HANDLE 1

typedef struct {
    char name[256];
    int number, finish;
    int rows[2], cols[2];
    unsigned char marks[2][MAX_ROWS * MAX_COLS];
    int barcodes;
    char barcode[MAX_BARCODES][289];
    char image[2][PATH_LEN];
} sheet;

typedef struct { char guid[37], product[16], serial[10], firm_ver[5], firm_sum[5], hard_ver[4]; unsigned int option; } device_info;
typedef struct { device_info main, reader[2], bcr, printer, stacker, image1, image2; } dv_device_info;
typedef struct { int back_side_reading, columns, reading_method, ctrl_multiple, thickness_type; } mark_conf;
typedef struct { int type, rows, columns; } mark_info;
typedef struct { int scanning_side, scan_ctrl_type, form_length_min, form_length_max, light_color[2], reso_type, reso_type_y; } image_conf;
typedef struct { int size; int face[2][7]; } image_conf_ex;
typedef struct { int scanning_side, color_type, area_number; int area[10][7]; } bcr_conf_ex;
typedef struct { int enable, start_pos, orientation, font_size, font_space, print_mode; } printer_conf;
typedef struct { int cx, cy; } form_size;
typedef struct { int face; int cutout[4]; int color_type, rotate, resolution, option; } image_data_conf;
typedef struct { int stop, print, reject; char text[42]; } print_eject;
typedef struct { int dv_status, sheet_count, tm_count[2], barcode_count, id, printed, stacked_id, result, finish, id_result, ng[4]; } sheet_result;
typedef struct { int dv_status, result, remain[3]; } cont_feed_result;
typedef void (*cont_feed_callback)(int sheet_number, print_eject *print_eject, int parameter);

typedef struct done { sheet *s; struct done *next; } done;

static char hopper[PATH_LEN];
static char **files;
static int file_count, next_file, opened;
static mark_conf marks = { 0, 48, 1, 1, 0 };
static image_conf image;
static image_conf_ex image_ex = { sizeof(image_conf_ex) };
static bcr_conf_ex bcr;
static printer_conf printer;
static sheet *current, *now, *prepared;
static cont_feed_callback registered;
static int registered_parameter, running, stopped, sheet_number;
static done *done_head, *done_tail;
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;

static int is_sheet(const struct dirent *e)
{
    size_t n = strlen(e->d_name);
    return n > 6 && strcmp(e->d_name + n - 6, ".sheet") == 0;
}

static void load_files(void)
{
    struct dirent **list;
    int i, n = scandir(hopper, &list, is_sheet, alphasort);
    for (i = 0; i < file_count; i++) free(files[i]);
    free(files);
    files = NULL;
    file_count = next_file = 0;
    if (n <= 0) return;
    files = calloc(n, sizeof *files);
    for (i = 0; i < n; i++) {
        files[i] = strdup(list[i]->d_name);
        free(list[i]);
    }
    free(list);
    file_count = n;
}

/* Takes the next sheet out of the hopper; NULL when it is empty or the sheet can't be read. */
static sheet *feed(int *empty)
{
    char path[PATH_LEN * 2], line[1024];
    int side = -1;
    sheet *s;
    FILE *f;
    *empty = next_file >= file_count;
    if (*empty) return NULL;
    s = calloc(1, sizeof *s);
    snprintf(s->name, sizeof s->name, "%s", files[next_file++]);
    snprintf(path, sizeof path, "%s/%s", hopper, s->name);
    if (!(f = fopen(path, "r"))) { free(s); return NULL; }
    while (fgets(line, sizeof line, f)) {
        char *p = line, *end;
        line[strcspn(line, "\r\n")] = 0;
        if (strcmp(line, "front") == 0) side = 0;
        else if (strcmp(line, "back") == 0) side = 1;
        else if (strncmp(line, "barcode ", 8) == 0) {
            if (s->barcodes < MAX_BARCODES) snprintf(s->barcode[s->barcodes++], 289, "%s", line + 8);
        } else if (strncmp(line, "image ", 6) == 0) {
            int face = strncmp(line + 6, "back ", 5) == 0;
            const char *file = line + 6 + (face ? 5 : 6);
            if (file[0] == '/') snprintf(s->image[face], PATH_LEN, "%s", file);
            else snprintf(s->image[face], PATH_LEN, "%s/%s", hopper, file);
        } else if (side >= 0 && s->rows[side] < MAX_ROWS) {
            int c = 0;
            for (long v = strtol(p, &end, 10); end != p && c < MAX_COLS; v = strtol(p, &end, 10)) {
                s->marks[side][s->rows[side] * MAX_COLS + c++] = (unsigned char)v;
                p = end;
            }
            if (c == 0) continue;
            if (s->cols[side] == 0) s->cols[side] = c;
            s->rows[side]++;
        }
    }
    fclose(f);
    return s;
}

static void eject(const sheet *s, int reject)
{
    char from[PATH_LEN * 2], to[PATH_LEN * 2];
    const char *pocket = reject ? "reject" : "accept";
    snprintf(to, sizeof to, "%s/%s", hopper, pocket);
    mkdir(to, 0777);
    snprintf(from, sizeof from, "%s/%s", hopper, s->name);
    snprintf(to, sizeof to, "%s/%s/%s", hopper, pocket, s->name);
    rename(from, to);
}

/* Each face reads as the sheet's whole mark grid (the larger rows and columns of the two faces);
 * rows and columns a face does not list read as 0. */
static int copy_marks(const sheet *s, int face, mark_info *info, unsigned char *buffer, int *size)
{
    int r, c, n = 0, rows, cols;
    if (!s || face < 0 || face > 1 || (face == 1 && marks.back_side_reading != 1)) return 0;
    rows = s->rows[0] > s->rows[1] ? s->rows[0] : s->rows[1];
    cols = s->cols[0] > s->cols[1] ? s->cols[0] : s->cols[1];
    if (rows == 0) return 0;
    for (r = 0; r < rows; r++)
        for (c = 0; c < cols && n < *size; c++) buffer[n++] = s->marks[face][r * MAX_COLS + c];
    info->type = 1; info->rows = rows; info->columns = cols;
    *size = n;
    return 1;
}

static int copy_barcode(const sheet *s, int index, unsigned char *type, unsigned char *data, int *length)
{
    int n;
    if (!s || index < 1 || index > s->barcodes) return 0;
    n = (int)strlen(s->barcode[index - 1]);
    if (n > *length) n = *length;
    memcpy(data, s->barcode[index - 1], n);
    *type = 0;
    *length = n;
    return 1;
}

static int copy_image(const sheet *s, int face, const char *file)
{
    char buffer[65536];
    size_t n;
    FILE *in, *out;
    if (!s || face < 0 || face > 1 || !s->image[face][0] || !(in = fopen(s->image[face], "rb"))) return 0;
    if (!(out = fopen(file, "wb"))) { fclose(in); return 0; }
    while ((n = fread(buffer, 1, sizeof buffer, in)) > 0) fwrite(buffer, 1, n, out);
    fclose(in);
    fclose(out);
    return 1;
}

int SkDv_OpenSingle(int *handle)
{
    struct stat st;
    const char *h = getenv("SCANNER_HOPPER");
    if (!h || stat(h, &st) != 0 || !S_ISDIR(st.st_mode)) return STS_NONE_DEVICE;
    snprintf(hopper, sizeof hopper, "%s", h);
    load_files();
    opened = 1;
    *handle = HANDLE;
    return STS_SUCCESS;
}

int SkDv_Close(int handle)
{
    if (handle != HANDLE || !opened) return STS_HANDLE_ERR;
    opened = 0;
    return STS_SUCCESS;
}

#define CHECK_HANDLE if (handle != HANDLE || !opened) return STS_HANDLE_ERR

int SkDv_ReqInit(int handle) { CHECK_HANDLE; return STS_SUCCESS; }

int SkDv_GetInfo(int handle, dv_device_info *info)
{
    CHECK_HANDLE;
    memset(info, 0, sizeof *info);
    strcpy(info->main.product, "SR stand-in");
    info->main.option = 0x20000000; /* barcode unit fitted */
    info->image1.option = 1;        /* imaging unit fitted */
    return STS_SUCCESS;
}

int SkDv_GetMarkConf(int handle, mark_conf *c) { CHECK_HANDLE; *c = marks; return STS_SUCCESS; }
int SkDv_SetMarkConf(int handle, mark_conf *c) { CHECK_HANDLE; if (c->columns < 1 || c->columns > MAX_COLS) return STS_PARAM_ERR; marks = *c; return STS_SUCCESS; }
int SkDv_GetImageConf(int handle, image_conf *c) { CHECK_HANDLE; *c = image; return STS_SUCCESS; }
int SkDv_SetImageConf(int handle, image_conf *c) { CHECK_HANDLE; image = *c; return STS_SUCCESS; }
int SkDv_GetImageConfEx(int handle, image_conf_ex *c) { CHECK_HANDLE; *c = image_ex; return STS_SUCCESS; }
int SkDv_SetImageConfEx(int handle, image_conf_ex *c) { CHECK_HANDLE; image_ex = *c; return STS_SUCCESS; }
int SkDv_GetBcrConfEx(int handle, bcr_conf_ex *c) { CHECK_HANDLE; *c = bcr; return STS_SUCCESS; }
int SkDv_SetBcrConfEx(int handle, bcr_conf_ex *c) { CHECK_HANDLE; if (c->area_number > 10) return STS_PARAM_ERR; bcr = *c; return STS_SUCCESS; }
int SkDv_GetPrinterConf(int handle, printer_conf *c) { CHECK_HANDLE; *c = printer; return STS_SUCCESS; }
int SkDv_SetPrinterConf(int handle, printer_conf *c) { CHECK_HANDLE; printer = *c; return STS_SUCCESS; }

int SkDv_ReqScanForm(int handle)
{
    int empty;
    CHECK_HANDLE;
    free(current);
    current = feed(&empty);
    return current ? STS_SUCCESS : empty ? STS_HOPPER_EMPTY : STS_PAPER_JAM;
}

int SkDv_ReqGetMarks(int handle, int face, mark_info *info, unsigned char *buffer, int *size)
{
    CHECK_HANDLE;
    if (!current) return STS_NO_DATA;
    if (!copy_marks(current, face, info, buffer, size)) *size = 0;
    return STS_SUCCESS;
}

int SkDv_ReqGetBcrDataCount(int handle, int *count)
{
    CHECK_HANDLE;
    if (!current) return STS_NO_DATA;
    *count = current->barcodes;
    return STS_SUCCESS;
}

int SkDv_ReqGetBcrData(int handle, int index, unsigned char *type, unsigned char *data, int *length)
{
    CHECK_HANDLE;
    return copy_barcode(current, index, type, data, length) ? STS_SUCCESS : STS_PARAM_ERR;
}

int SkDv_GetFormSize(int handle, form_size *size)
{
    CHECK_HANDLE;
    if (!current) return STS_NO_DATA;
    size->cx = 2159; size->cy = 2794; /* letter, in tenths of a millimetre */
    return STS_SUCCESS;
}

/* Answers 1 when the image was saved. */
int SkDv_SaveImageData(int handle, image_data_conf *data, void *file_conf, const char *file)
{
    CHECK_HANDLE;
    return copy_image(current, data->face, file) ? 1 : STS_NO_DATA;
}

int SkDv_ReqPrintString(int handle, const char *text)
{
    CHECK_HANDLE;
    if (!current) return STS_NO_DATA;
    printf("print on %s: %s\n", current->name, text);
    fflush(stdout);
    return STS_SUCCESS;
}

/* 1 and 3 eject to the main stacker, 2 and 4 to the reject stacker. */
int SkDv_ReqEjectForm(int handle, int direction)
{
    CHECK_HANDLE;
    if (direction < 1 || direction > 4) return STS_PARAM_ERR;
    if (current) eject(current, direction == 2 || direction == 4);
    free(current);
    current = NULL;
    return STS_SUCCESS;
}

/* Continuous feed. */

static void feed_one(cont_feed_callback callback, int parameter)
{
    print_eject answer;
    int empty;
    sheet *s = stopped ? NULL : feed(&empty);
    if (!s) {
        pthread_mutex_lock(&lock);
        running = 0;
        pthread_mutex_unlock(&lock);
        return;
    }
    memset(&answer, 0, sizeof answer);
    s->number = ++sheet_number;
    now = s;
    callback(s->number, &answer, parameter);
    now = NULL;
    eject(s, answer.reject);
    if (answer.print) printf("print on %s: %.42s\n", s->name, answer.text);
    fflush(stdout);
    if (answer.stop) stopped = 1;
    s->finish = stopped || next_file >= file_count;
    pthread_mutex_lock(&lock);
    done *d = calloc(1, sizeof *d);
    d->s = s;
    if (done_tail) done_tail->next = d; else done_head = d;
    done_tail = d;
    if (s->finish) running = 0;
    pthread_mutex_unlock(&lock);
}

static void *feed_thread(void *callback)
{
    while (running) feed_one((cont_feed_callback)callback, registered_parameter);
    return NULL;
}

/* Answers 1 when the callback is registered. */
int SkDv_RegistPrintEjectCallback(int handle, cont_feed_callback callback, int *parameter)
{
    CHECK_HANDLE;
    if (!callback) return STS_PARAM_ERR;
    registered = callback;
    registered_parameter = parameter ? *parameter : 0;
    return 1;
}

int SkDv_ReqContFeedSheet(int handle, int request, int error_reject)
{
    pthread_t thread;
    CHECK_HANDLE;
    stopped = 0;
    sheet_number = 0;
    running = 1;
    if (registered) {
        pthread_create(&thread, NULL, feed_thread, (void *)registered);
        pthread_detach(thread);
        registered = NULL;
    }
    return STS_SUCCESS;
}

int SkDv_PollingPrintEject(int handle, cont_feed_callback callback, int *parameter)
{
    CHECK_HANDLE;
    if (running) feed_one(callback, parameter ? *parameter : 0);
    return STS_SUCCESS;
}

int SkDv_ReqContFeed_Cancel(int handle) { CHECK_HANDLE; stopped = 1; return STS_SUCCESS; }

int SkDv_IsContFeedRunning(int handle)
{
    int r;
    pthread_mutex_lock(&lock);
    r = running;
    pthread_mutex_unlock(&lock);
    return r;
}

int SkDv_IsContFeedDataFinished(int handle)
{
    int r;
    pthread_mutex_lock(&lock);
    r = !running && !done_head;
    pthread_mutex_unlock(&lock);
    return r;
}

int SkDv_ExistDoneData(int handle)
{
    int r;
    pthread_mutex_lock(&lock);
    r = done_head != NULL;
    pthread_mutex_unlock(&lock);
    return r;
}

int SkDv_PrepareContData(int handle)
{
    done *d;
    CHECK_HANDLE;
    pthread_mutex_lock(&lock);
    d = done_head;
    if (d) {
        done_head = d->next;
        if (!done_head) done_tail = NULL;
    }
    pthread_mutex_unlock(&lock);
    if (!d) return STS_NO_DATA;
    free(prepared);
    prepared = d->s;
    free(d);
    return STS_SUCCESS;
}

int SkDv_GetContDataNumber(int handle) { return prepared ? prepared->number : 0; }

/* The _Now calls read the sheet being fed, from inside the callback; nonzero answers success. */
int SkDv_GetContDataMarks_Now(int handle, int face, mark_info *info, unsigned char *buffer, int *size) { return copy_marks(now, face, info, buffer, size); }
int SkDv_GetContDataBarcodesCount_Now(int handle, int *count) { if (!now) return 0; *count = now->barcodes; return 1; }
int SkDv_GetContDataBarcodesData_Now(int handle, int index, unsigned char *type, unsigned char *data, int *length) { return copy_barcode(now, index, type, data, length); }
int SkDv_GetContDataBarcodesData(int handle, int index, unsigned char *type, unsigned char *data, int *length) { return copy_barcode(prepared, index, type, data, length); }
int SkDv_SaveContJpegImage(int handle, int face, const char *file) { return copy_image(prepared, face, file); }

int SkDv_GetContDataSheetResult(int handle, sheet_result *result)
{
    if (!prepared) return 0;
    memset(result, 0, sizeof *result);
    result->sheet_count = prepared->number;
    result->barcode_count = prepared->barcodes;
    result->finish = prepared->finish;
    return 1;
}

/* Ends with the hopper empty, or cancelled (result 3) after a stop. */
int SkDv_GetContFeedResult(int handle, cont_feed_result *result)
{
    memset(result, 0, sizeof *result);
    result->dv_status = stopped ? 0 : STS_HOPPER_EMPTY;
    result->result = stopped ? 3 : 0;
    return 1;
}
