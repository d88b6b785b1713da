/* Stand-in for ds_hemera.dll, the driver of the Datawin Hemera camera scanner, which is a device
 * and not in the repository. It answers the entry points that 055's HemeraSS calls and feeds
 * sheets from a folder the run prepares: the folder named by the SCANNER_HOPPER environment
 * variable (no folder: no device, ds_initialize_device fails with -2). Each "*.sheet" text file
 * in it, in name order, is one sheet:
 *     front            rows of mark levels (0-15) follow, one row a line, separated by spaces
 *     back             the same for the back side
 *     barcode TEXT     a barcode printed on the sheet (read by the front camera)
 *     image front F    the page image of a side (a JPEG file, relative to the folder)
 * After ds_ip_start every sheet gives, under one document number, an OMR result block for each
 * camera whose OMR processing is enabled and the JPEG of each camera whose image download is
 * enabled; when the hopper is empty the transporter reports end of batch. ds_set_destination_bin
 * moves the sheet file into the folder's "accept" (pocket 1) or "reject" (pocket 3) subfolder.
 * ds_get_log returns the lines this stand-in logged. Calls keep working after ds_close_device. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <stdint.h>
#include <dirent.h>
#include <sys/stat.h>

#define MAX_ROWS 155
#define MAX_COLS 48
#define MAX_BARCODES 20
#define PATH_LEN 4096

typedef struct {
    int rows[2], cols[2];
    unsigned char marks[2][MAX_ROWS * MAX_COLS];
    int barcodes;
    char barcode[MAX_BARCODES][289];
    char image[2][PATH_LEN];
} sheet;

typedef struct block {
    int document, camera, image_id, type, size;
    unsigned char *data;
    struct block *next;
} block;

static char hopper[PATH_LEN];
static char **files;
static int file_count, next_file, started;
static int process_enabled[2][2]; /* [camera][image slot]: slot 0 OMR, slot 1 image download */
static block *queue_head, *queue_tail;
static char *log_text;
static size_t log_len;

static void log_line(const char *format, const char *a, long b)
{
    char line[PATH_LEN + 128];
    int n = snprintf(line, sizeof line, format, a, b);
    log_text = realloc(log_text, log_len + n + 1);
    memcpy(log_text + log_len, line, n + 1);
    log_len += n;
}

static int find_hopper(void)
{
    struct stat st;
    const char *h = getenv("SCANNER_HOPPER");
    if (!h || stat(h, &st) != 0 || !S_ISDIR(st.st_mode)) return 0;
    snprintf(hopper, sizeof hopper, "%s", h);
    return 1;
}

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

static int read_sheet(const char *name, sheet *s)
{
    char path[PATH_LEN * 2], line[1024];
    int side = -1;
    FILE *f;
    memset(s, 0, sizeof *s);
    snprintf(path, sizeof path, "%s/%s", hopper, name);
    if (!(f = fopen(path, "r"))) return 0;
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
    return 1;
}

static void enqueue(int document, int camera, int image_id, int type, unsigned char *data, int size)
{
    block *b = calloc(1, sizeof *b);
    b->document = document; b->camera = camera; b->image_id = image_id;
    b->type = type; b->data = data; b->size = size;
    if (queue_tail) queue_tail->next = b; else queue_head = b;
    queue_tail = b;
}

static void put_word(unsigned char *buf, int word, int value)
{
    buf[word * 4] = value & 0xff; buf[word * 4 + 1] = (value >> 8) & 0xff;
    buf[word * 4 + 2] = (value >> 16) & 0xff; buf[word * 4 + 3] = (value >> 24) & 0xff;
}

/* The OMR result of one side: word 8 columns per row, word 9 the cell count N, the cells from
 * word 34 in steps of four words, last cell first, word 17 the barcode count and word 20 the
 * word where the barcodes start, each as an id word, a length word and its bytes padded to 4. */
static void enqueue_omr(int document, int camera, const sheet *s)
{
    int rows = s->rows[camera], cols = s->cols[camera] ? s->cols[camera] : 1;
    int n = rows * s->cols[camera], barcodes = camera == 0 ? s->barcodes : 0;
    int start = 34 + 4 * n, words = start, i, r, w;
    unsigned char *buf;
    for (i = 0; i < barcodes; i++) words += 2 + ((int)strlen(s->barcode[i]) + 3) / 4;
    buf = calloc(words, 4);
    put_word(buf, 8, cols);
    put_word(buf, 9, n);
    for (r = 0, i = 0; r < rows; r++)
        for (int c = 0; c < s->cols[camera]; c++, i++)
            put_word(buf, 34 + 4 * (n - 1 - i), s->marks[camera][r * MAX_COLS + c]);
    put_word(buf, 17, barcodes);
    put_word(buf, 20, start);
    for (i = 0, w = start; i < barcodes; i++) {
        int len = (int)strlen(s->barcode[i]);
        put_word(buf, w, i + 1);
        put_word(buf, w + 1, len);
        memcpy(buf + (w + 2) * 4, s->barcode[i], len);
        w += 2 + (len + 3) / 4;
    }
    enqueue(document, camera, 0, 100, buf, words * 4);
}

static void enqueue_image(int document, int camera, const char *path)
{
    FILE *f = fopen(path, "rb");
    long size;
    unsigned char *buf;
    if (!f) { log_line("image %s missing\n", path, 0); return; }
    fseek(f, 0, SEEK_END);
    size = ftell(f);
    fseek(f, 0, SEEK_SET);
    buf = malloc(size > 0 ? size : 1);
    size = (long)fread(buf, 1, size, f);
    fclose(f);
    enqueue(document, camera, 1, 1, buf, (int)size);
}

static void feed_next(void)
{
    sheet *s = malloc(sizeof *s);
    int document = next_file + 1, camera;
    if (read_sheet(files[next_file++], s)) {
        log_line("feed %s as document %ld\n", files[document - 1], document);
        for (camera = 0; camera < 2; camera++)
            if (process_enabled[camera][0]) enqueue_omr(document, camera, s);
        for (camera = 0; camera < 2; camera++)
            if (process_enabled[camera][1] && s->image[camera][0]) enqueue_image(document, camera, s->image[camera]);
    }
    free(s);
}

int ds_initialize_device(int device_id)
{
    if (!find_hopper()) return -2;
    log_line("initialize device %s%ld\n", "", device_id);
    return 0;
}

int ds_close_device(int device_id) { log_line("close device %s%ld\n", "", device_id); return 0; }
int ds_ip_reset(int device_id, int reset_mode) { memset(process_enabled, 0, sizeof process_enabled); return 0; }
int ds_set_ip_parameter_integer(int device_id, int camera_id, int parameter, int value) { return camera_id == 0 || camera_id == 1 ? 0 : -39; }
int ds_set_bar_code_parameter_integer(int device_id, int camera_id, int image_id, int bar_code_id, int parameter, int value) { return bar_code_id < 16 ? 0 : -70; }

int ds_set_image_parameter_integer(int device_id, int camera_id, int image_id, int parameter, int value)
{
    if (camera_id < 0 || camera_id > 1 || image_id < 0 || image_id > 1) return -9;
    if (parameter == 0x8001) process_enabled[camera_id][image_id] = value != 0;
    return 0;
}

int ds_configure_camera(int device_id, int camera_id, int dpi_resolution, int transporter_speed, int reverse_direction, intptr_t *max_speed)
{
    *max_speed = 3000;
    return camera_id == 0 || camera_id == 1 ? 0 : -39;
}

/* The transporter acknowledges a command by echoing it. */
int ds_paper_track_direct(int device_id, int time_out, const unsigned char *command, int size, intptr_t *response, intptr_t *response_size)
{
    unsigned char *reply = malloc(size > 0 ? size : 1);
    memcpy(reply, command, size);
    *response = (intptr_t)reply;
    *response_size = size;
    return 0;
}

int ds_dispose_buffer(void *buffer) { free(buffer); return 0; }

int ds_ip_start(int device_id)
{
    if (!find_hopper()) return -2;
    while (queue_head) { block *b = queue_head; queue_head = b->next; free(b->data); free(b); }
    queue_tail = NULL;
    load_files();
    started = 1;
    log_line("start: %s, %ld sheets\n", hopper, file_count);
    return 0;
}

int ds_ip_stop(int device_id) { started = 0; log_line("stop%s %ld\n", "", next_file); return 0; }

int ds_wait_for_image_ready_ex(int device_id, int timeout_ms, intptr_t *ip_status, intptr_t *queue_length, intptr_t *queue_capacity,
    intptr_t *camera_status, intptr_t *transporter_status, intptr_t *reserved_1, intptr_t *reserved_2)
{
    *ip_status = *queue_length = *queue_capacity = *camera_status = *reserved_1 = *reserved_2 = 0;
    if (!started) { *transporter_status = 0; return -101; }
    while (!queue_head && next_file < file_count) feed_next();
    *transporter_status = queue_head ? 1 : 2;
    return 0;
}

int ds_get_image(int device_id, intptr_t *document_id, intptr_t *camera_id, intptr_t *image_id, intptr_t *image_buffer,
    intptr_t *image_buffer_size, intptr_t *image_height, intptr_t *image_width, intptr_t *image_type, intptr_t *leading_edge_ms,
    intptr_t *trailing_edge_ms, intptr_t *queue_length, intptr_t *queue_capacity, intptr_t *image_processing_status)
{
    block *b = queue_head;
    *image_height = *image_width = *leading_edge_ms = *trailing_edge_ms = *queue_length = *queue_capacity = *image_processing_status = 0;
    if (!b) return -4;
    queue_head = b->next;
    if (!queue_head) queue_tail = NULL;
    *document_id = b->document; *camera_id = b->camera; *image_id = b->image_id;
    *image_buffer = (intptr_t)b->data; *image_buffer_size = b->size; *image_type = b->type;
    free(b);
    return 0;
}

int ds_set_destination_bin(int device_id, int document_number, int destination)
{
    char from[PATH_LEN * 2], to[PATH_LEN * 2];
    const char *pocket = destination == 3 ? "reject" : "accept";
    if (document_number < 1 || document_number > file_count) return -39;
    snprintf(to, sizeof to, "%s/%s", hopper, pocket);
    mkdir(to, 0777);
    snprintf(from, sizeof from, "%s/%s", hopper, files[document_number - 1]);
    snprintf(to, sizeof to, "%s/%s/%s", hopper, pocket, files[document_number - 1]);
    rename(from, to);
    log_line("sort %s to pocket %ld\n", files[document_number - 1], destination);
    return 0;
}

int ds_get_log(int device_id, intptr_t *log_buffer, intptr_t *log_size)
{
    char *copy = malloc(log_len + 1);
    memcpy(copy, log_text ? log_text : "", log_len + 1);
    *log_buffer = (intptr_t)copy;
    *log_size = (intptr_t)log_len;
    return 0;
}
