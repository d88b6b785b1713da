/* Stand-in for ROORec90.dll, the suite's native OMR recognition engine, which is not in the
 * repository. It does the engine's part on the page image it is given: darkness of each bubble
 * cell, the bubble layout of a field (registration), the search for a field's bubbles, the shift
 * that aligns a field's layout with a scanned page, and timing-mark reading for classic forms.
 * The image arrives as an 8-bit greyscale PGM (P5) file; field coordinates are in hundredths of
 * an inch and become pixels through the resolutions given at load time. A pixel darker than
 * 128 counts as ink. Return codes: 0 success, 1 no image, 2 a cell holds no mark, 3 to 6 a mark
 * is cut by the field's left, right, top or bottom edge, 7 nothing found. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

typedef struct { short x, y; } read_point;
typedef struct {
    read_point top_left, bottom_right;
    short height, width, percent_filled;
    int is_grouped;
    short large_mark, num_filled_pixels, group;
    int normal;
} read_mark;
typedef struct { int left, top, width, height; } read_area;

static unsigned char *image;
static int width, height;
static double xscale = 1, yscale = 1; /* pixels per hundredth of an inch */

static int ink(int x, int y) {
    return x >= 0 && y >= 0 && x < width && y < height && image[(long)y * width + x] < 128;
}
static int px(double units) { return (int)(units * xscale + 0.5); }
static int py(double units) { return (int)(units * yscale + 0.5); }
static short ux(double pixels) { return (short)(pixels / xscale + 0.5); }
static short uy(double pixels) { return (short)(pixels / yscale + 0.5); }

static int count_ink(int l, int t, int r, int b) {
    int n = 0, x, y;
    for (y = t; y < b; y++) for (x = l; x < r; x++) n += ink(x, y);
    return n;
}

short ROOREC_load_image(const char *file, int pointer, short xres, short yres, short w, short h) {
    FILE *f = fopen(file, "rb");
    int maxval, c;
    (void)pointer; (void)w; (void)h;
    if (!f) return 1;
    free(image); image = NULL;
    if (fscanf(f, "P5 %d %d %d", &width, &height, &maxval) != 3 || width <= 0 || height <= 0) { fclose(f); return 1; }
    c = fgetc(f); (void)c;
    image = malloc((size_t)width * height);
    if (fread(image, 1, (size_t)width * height, f) != (size_t)width * height) { fclose(f); free(image); image = NULL; return 1; }
    fclose(f);
    xscale = (xres > 0 ? xres : 100) / 100.0;
    yscale = (yres > 0 ? yres : 100) / 100.0;
    return 0;
}

short ROOREC_unload_image(void) { free(image); image = NULL; width = height = 0; return 0; }

/* Finds the mark in each of the rows x cols cells of the field box: its bounding box of ink and
 * the share of that box that is ink. cells[(r * cols + c)] receives the mark. */
static short find_marks(int rows, int cols, int l, int t, int r, int b, read_mark *cells) {
    int row, col, x, y;
    double cw, ch;
    if (!image) return 1;
    if (rows <= 0 || cols <= 0 || r <= l || b <= t) return 7;
    l = px(l); r = px(r); t = py(t); b = py(b);
    cw = (double)(r - l) / cols; ch = (double)(b - t) / rows;
    for (row = 0; row < rows; row++) for (col = 0; col < cols; col++) {
        int cl = l + (int)(col * cw), cr = l + (int)((col + 1) * cw);
        int ct = t + (int)(row * ch), cb = t + (int)((row + 1) * ch);
        int minx = cr, miny = cb, maxx = -1, maxy = -1, n = 0;
        read_mark *m = &cells[row * cols + col];
        for (y = ct; y < cb; y++) for (x = cl; x < cr; x++) if (ink(x, y)) {
            n++;
            if (x < minx) minx = x;
            if (x > maxx) maxx = x;
            if (y < miny) miny = y;
            if (y > maxy) maxy = y;
        }
        if (n == 0) return 2;
        if (minx == cl && col == 0) return 3;
        if (maxx == cr - 1 && col == cols - 1) return 4;
        if (miny == ct && row == 0) return 5;
        if (maxy == cb - 1 && row == rows - 1) return 6;
        memset(m, 0, sizeof *m);
        m->top_left.x = (short)minx; m->top_left.y = (short)miny;
        m->bottom_right.x = (short)maxx; m->bottom_right.y = (short)maxy;
        m->width = (short)(maxx - minx + 1); m->height = (short)(maxy - miny + 1);
        m->num_filled_pixels = (short)(n > 32767 ? 32767 : n);
        m->percent_filled = (short)(100.0 * n / ((double)m->width * m->height) + 0.5);
        m->normal = 1;
    }
    return 0;
}

/* The layout the template keeps for a field: average height, width and fill, the first mark's
 * offsets from the field's top and left, then the column and the row deltas, each list led by a
 * zero. Everything is in hundredths of an inch. */
static void layout(int rows, int cols, int l, int t, const read_mark *cells, short *extra) {
    double h = 0, w = 0, f = 0;
    int i, n = rows * cols;
    for (i = 0; i < n; i++) { h += cells[i].height; w += cells[i].width; f += cells[i].percent_filled; }
    extra[0] = uy(h / n); extra[1] = ux(w / n); extra[2] = (short)(f / n + 0.5);
    extra[3] = (short)(uy(cells[0].top_left.y) - t);
    extra[4] = (short)(ux(cells[0].top_left.x) - l);
    extra[5] = 0;
    for (i = 1; i < cols; i++) extra[5 + i] = (short)(ux(cells[i].top_left.x) - ux(cells[i - 1].top_left.x));
    extra[5 + cols] = 0;
    for (i = 1; i < rows; i++) extra[5 + cols + i] = (short)(uy(cells[i * cols].top_left.y) - uy(cells[(i - 1) * cols].top_left.y));
}

short ROOREC_check_omr_field_fill(short rows, short cols, short l, short t, short r, short b, short *extra, short *fill) {
    read_mark *cells;
    short rc;
    int i;
    if (rows <= 0 || cols <= 0) return 7;
    cells = calloc((size_t)rows * cols, sizeof *cells);
    rc = find_marks(rows, cols, l, t, r, b, cells);
    if (rc == 0) {
        layout(rows, cols, l, t, cells, extra);
        if (fill) for (i = 0; i < rows * cols; i++) fill[i] = cells[i].percent_filled;
    }
    free(cells);
    return rc;
}

short ROOREC_check_omr_field(short rows, short cols, short l, short t, short r, short b, short *extra) {
    return ROOREC_check_omr_field_fill(rows, cols, l, t, r, b, extra, NULL);
}

short ROOREC_check_image_field(short l, short t, short r, short b, int *fill) {
    if (!image) return 1;
    *fill = count_ink(px(l), py(t), px(r), py(b));
    return 0;
}

short ROOREC_get_mark_areas(short rows, short cols, short l, short t, short r, short b, short avg_w, short avg_h, read_mark *marks) {
    read_mark *cells;
    short rc;
    int row, col;
    (void)avg_w; (void)avg_h;
    if (rows <= 0 || cols <= 0) return 7;
    cells = calloc((size_t)rows * cols, sizeof *cells);
    rc = find_marks(rows, cols, l, t, r, b, cells);
    /* The caller's array is indexed (column, row). */
    if (rc == 0) for (col = 0; col < cols; col++) for (row = 0; row < rows; row++) marks[col * rows + row] = cells[row * cols + col];
    free(cells);
    return rc;
}

/* Shifts the field's registered layout over the page, up to expansion pixels each way (a
 * sixteenth of an inch when expansion is 0), and reports the pixel shift that puts the most ink
 * inside the expected marks. */
short ROOREC_align_omr_field(short rows, short cols, short l, short t, short r, short b, short expansion,
                             short *xoffset, short *yoffset, read_mark *marks, short *extra) {
    int radius = expansion > 0 ? expansion : (int)(xscale * 100 / 16), dx, dy, row, col, best = -1, bx = 0, by = 0;
    int mw = px(extra[1]), mh = py(extra[0]);
    (void)r; (void)b; (void)marks;
    if (!image) return 1;
    if (rows <= 0 || cols <= 0 || mw <= 0 || mh <= 0) return 7;
    for (dy = -radius; dy <= radius; dy++) for (dx = -radius; dx <= radius; dx++) {
        int score = 0, y = py(t + extra[3]) + dy;
        for (row = 0; row < rows; row++) {
            int x = px(l + extra[4]) + dx;
            if (row > 0) y += py(extra[5 + cols + row]);
            for (col = 0; col < cols; col++) {
                if (col > 0) x += px(extra[5 + col]);
                score += count_ink(x, y, x + mw, y + mh);
            }
        }
        if (score > best || (score == best && abs(dx) + abs(dy) < abs(bx) + abs(by))) { best = score; bx = dx; by = dy; }
    }
    /* A best shift on the edge of the window may lie beyond it: the caller widens the search. */
    if (best <= 0 || abs(bx) == radius || abs(by) == radius) return 7;
    *xoffset = (short)bx; *yoffset = (short)by;
    return 0;
}

/* Counts the columns and rows of marks in the box from the ink profile along each axis. */
short ROOREC_search_omr_field(short l, short t, short r, short b, short *rows, short *cols) {
    int x, y, runs, inside, L = px(l), R = px(r), T = py(t), B = py(b);
    if (!image) return 1;
    for (runs = 0, inside = 0, x = L; x < R; x++) {
        int on = count_ink(x, T, x + 1, B) > 0;
        if (on && !inside) runs++;
        inside = on;
    }
    *cols = (short)runs;
    for (runs = 0, inside = 0, y = T; y < B; y++) {
        int on = count_ink(L, y, R, y + 1) > 0;
        if (on && !inside) runs++;
        inside = on;
    }
    *rows = (short)runs;
    return (*rows > 0 && *cols > 0) ? 0 : 7;
}

/* Timing marks are the bars down the page's left edge, in the first column of the grid. */
short ROOREC_find_classic(short num_cols, read_area *marks, short *num_marks) {
    int strip, y, start = -1, n = 0, capacity = *num_marks > 0 ? *num_marks : 32767;
    if (!image) return 1;
    if (num_cols <= 0) return 7;
    strip = width / num_cols;
    for (y = 0; y <= height; y++) {
        int on = y < height && count_ink(0, y, strip, y + 1) * 2 > strip;
        if (on && start < 0) start = y;
        if (!on && start >= 0) {
            if (n < capacity) { marks[n].left = 0; marks[n].top = start; marks[n].width = strip; marks[n].height = y - start; }
            n++; start = -1;
        }
    }
    *num_marks = (short)(n < capacity ? n : capacity);
    return n > 0 ? 0 : 7;
}

/* Reads the grid the timing marks define: one row per mark, num_cols columns of col_width
 * inches; page[row * num_cols + col] receives the percent of ink in the cell. */
short ROOREC_read_classic(short num_cols, float col_width, short *page, read_area *marks, short *num_marks,
                          short start_row, short start_col, short end_row, short end_col) {
    int row, col, cw = (int)(col_width * xscale * 100 + 0.5);
    short rc = ROOREC_find_classic(num_cols, marks, num_marks);
    if (rc != 0) return rc;
    if (cw <= 0) return 7;
    for (row = start_row; row <= end_row && row < *num_marks; row++)
        for (col = start_col; col <= end_col && col < num_cols; col++) {
            int l = col * cw, t = marks[row].top, area = cw * marks[row].height;
            page[row * num_cols + col] = (short)(area > 0 ? 100 * count_ink(l, t, l + cw, t + marks[row].height) / area : 0);
        }
    return 0;
}
