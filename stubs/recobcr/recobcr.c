/*
 * Stand-in for recobcr.dll, the barcode-recognition library that src/BCRDemo/BCRDemo.vb declares,
 * which can't be had here. Built as librecobcr.so beside the exe, where Mono finds it for
 * "recobcr.dll". Only the members that Form1 calls; the decoding is handed to zbar.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <zbar.h>

#define MAX_SESSIONS 16
#define MAX_IMAGES 64
#define MAX_CODES 64

/* Symbology bits of BCRDemo.vb and the zbar symbologies that read them. */
static const struct { int bit; zbar_symbol_type_t type; } symbologies[] = {
    { 1, ZBAR_I25 }, { 32, ZBAR_CODE39 }
};

typedef struct {
    char *text;
    int type;
    int orientation;
} Code;

typedef struct {
    int used;
    int count;
    Code codes[MAX_CODES];
} Session;

static Session sessions[MAX_SESSIONS];
/* Loaded images as 8-bit grey; a handle is the slot's index plus 1. */
static zbar_image_t *images[MAX_IMAGES];

static Session *find_session(int session)
{
    if (session < 1 || session > MAX_SESSIONS || !sessions[session - 1].used)
        return NULL;
    return &sessions[session - 1];
}

static Code *find_code(int session, int index)
{
    Session *s = find_session(session);
    return s && index >= 0 && index < s->count ? &s->codes[index] : NULL;
}

static void clear_codes(Session *s)
{
    for (int i = 0; i < s->count; i++)
        free(s->codes[i].text);
    s->count = 0;
}

/* Reads an n-byte little-endian number. */
static int read_le(const unsigned char *p, int n)
{
    unsigned v = 0;
    while (n--)
        v = v << 8 | p[n];
    return (int)v;
}

/* A packed DIB (BITMAPINFOHEADER, palette, pixels) as an 8-bit grey zbar image, or NULL. */
static zbar_image_t *grey_image(const unsigned char *dib, long size)
{
    if (size < 40)
        return NULL;
    int header = read_le(dib, 4), width = read_le(dib + 4, 4), height = read_le(dib + 8, 4);
    int bits = read_le(dib + 14, 2), compression = read_le(dib + 16, 4);
    int colors = bits > 8 ? 0 : read_le(dib + 32, 4) ? read_le(dib + 32, 4) : 1 << bits;
    int rows = height < 0 ? -height : height;
    long stride = ((long)width * bits + 31) / 32 * 4;
    const unsigned char *palette = dib + header, *pixels = palette + 4L * colors;
    if (header < 40 || compression != 0 || width <= 0 || rows == 0
        || (bits != 1 && bits != 4 && bits != 8 && bits != 24 && bits != 32)
        || pixels + stride * rows > dib + size)
        return NULL;

    unsigned char *grey = malloc((size_t)width * rows);
    for (int y = 0; y < rows; y++) {
        /* A positive height stores the rows bottom up. */
        const unsigned char *row = pixels + stride * (height > 0 ? rows - 1 - y : y);
        for (int x = 0; x < width; x++) {
            const unsigned char *bgr = row + (long)x * bits / 8;
            if (bits <= 8) {
                int index = *bgr >> (8 - bits - x * bits % 8) & ((1 << bits) - 1);
                bgr = palette + 4 * (index < colors ? index : 0);
            }
            grey[(long)y * width + x] = (bgr[0] * 29 + bgr[1] * 150 + bgr[2] * 77) >> 8;
        }
    }
    zbar_image_t *image = zbar_image_create();
    zbar_image_set_format(image, zbar_fourcc('Y', '8', '0', '0'));
    zbar_image_set_size(image, width, rows);
    zbar_image_set_data(image, grey, (unsigned long)width * rows, zbar_image_free_data);
    return image;
}

/* Whether the last character is the check digit of the others: Code 39 modulo 43, Interleaved
 * 2 of 5 modulo 10 with weights 3 and 1 from the right. */
static int check_digit_ok(const char *text, int type)
{
    static const char code39[] = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ-. $/+%";
    int n = (int)strlen(text), sum = 0;
    if (n < 2)
        return 0;
    for (int i = 0; i < n - 1; i++) {
        if (type == 32) {
            const char *p = strchr(code39, text[i]);
            if (!p)
                return 0;
            sum += (int)(p - code39);
        } else {
            sum += (text[i] - '0') * ((n - 2 - i) % 2 ? 1 : 3);
        }
    }
    if (type == 32)
        return code39[sum % 43] == text[n - 1];
    return (10 - sum % 10) % 10 == text[n - 1] - '0';
}

int BCR_Init(const char *name, const char *key)
{
    for (int i = 0; i < MAX_SESSIONS; i++) {
        if (!sessions[i].used) {
            sessions[i].used = 1;
            return i + 1;
        }
    }
    return 0;
}

void BCR_Done(int session)
{
    Session *s = find_session(session);
    if (s) {
        clear_codes(s);
        s->used = 0;
    }
}

int BCR_LoadImage(int session, const char *file_name)
{
    FILE *f = fopen(file_name, "rb");
    if (!f)
        return 0;
    fseek(f, 0, SEEK_END);
    long size = ftell(f);
    unsigned char *data = size > 14 ? malloc(size) : NULL;
    rewind(f);
    int read = data && fread(data, 1, size, f) == (size_t)size;
    fclose(f);

    int slot = 0;
    while (slot < MAX_IMAGES && images[slot])
        slot++;
    /* The packed DIB follows the file's 14-byte header. */
    if (read && slot < MAX_IMAGES && data[0] == 'B' && data[1] == 'M')
        images[slot] = grey_image(data + 14, size - 14);
    free(data);
    return slot < MAX_IMAGES && images[slot] ? slot + 1 : 0;
}

void BCR_FreeImage(int session, int image)
{
    if (image >= 1 && image <= MAX_IMAGES && images[image - 1]) {
        zbar_image_destroy(images[image - 1]);
        images[image - 1] = NULL;
    }
}

int BCR_RecognizeEx(int session, int image, int code_type, int max_codes, int min_len,
                    int max_len, int laser_size, int laser_step, int quality, int orientation,
                    int verify_check_digit)
{
    Session *s = find_session(session);
    if (!s || image < 1 || image > MAX_IMAGES || !images[image - 1])
        return -1;
    clear_codes(s);

    zbar_image_scanner_t *scanner = zbar_image_scanner_create();
    zbar_image_scanner_set_config(scanner, ZBAR_NONE, ZBAR_CFG_ENABLE, 0);
    for (size_t i = 0; i < sizeof symbologies / sizeof *symbologies; i++) {
        if (code_type & symbologies[i].bit) {
            zbar_image_scanner_set_config(scanner, symbologies[i].type, ZBAR_CFG_ENABLE, 1);
            zbar_image_scanner_set_config(scanner, symbologies[i].type, ZBAR_CFG_MIN_LEN, min_len);
            zbar_image_scanner_set_config(scanner, symbologies[i].type, ZBAR_CFG_MAX_LEN, max_len);
        }
    }
    zbar_image_scanner_set_config(scanner, ZBAR_NONE, ZBAR_CFG_X_DENSITY, laser_step);
    zbar_image_scanner_set_config(scanner, ZBAR_NONE, ZBAR_CFG_Y_DENSITY, laser_step);
    zbar_scan_image(scanner, images[image - 1]);

    /* zbar's orientations up, right, down and left as the direction bits of BCRDemo.vb. */
    static const int directions[] = { 1, 4, 2, 8 };
    const zbar_symbol_t *symbol = zbar_image_first_symbol(images[image - 1]);
    for (; symbol && s->count < max_codes && s->count < MAX_CODES; symbol = zbar_symbol_next(symbol)) {
        const char *text = zbar_symbol_get_data(symbol);
        int type = zbar_symbol_get_type(symbol) == ZBAR_CODE39 ? 32 : 1;
        int turn = zbar_symbol_get_orientation(symbol);
        int direction = turn >= 0 ? directions[turn] : 0;
        if (!(orientation & direction) || (verify_check_digit == 1 && !check_digit_ok(text, type)))
            continue;
        s->codes[s->count++] = (Code){ strdup(text), type, direction };
    }
    zbar_image_scanner_destroy(scanner);
    return s->count;
}

int BCR_GetCodeText(int session, int index, char *buffer)
{
    Code *code = find_code(session, index);
    if (!code)
        return -1;
    strcpy(buffer, code->text);
    return (int)strlen(code->text);
}

int BCR_GetCodeLen(int session, int index)
{
    Code *code = find_code(session, index);
    return code ? (int)strlen(code->text) : -1;
}

int BCR_GetCodeType(int session, int index)
{
    Code *code = find_code(session, index);
    return code ? code->type : -1;
}

int BCR_GetCodeOrientation(int session, int index)
{
    Code *code = find_code(session, index);
    return code ? code->orientation : -1;
}
