/* Stand-in for the few CoreFoundation functions that PriviZoMobileiPhone's CFConverter declares and
 * calls: CFData and CFString objects (no reference counting, never freed). A CFString keeps its text in
 * UTF-8; lengths and ranges count UTF-16 units, as CoreFoundation's do. Encodings: UTF-8 and UTF-16LE. */
#include <iconv.h>
#include <stdlib.h>
#include <string.h>
#include "mobiledevice.h"

typedef struct { int location, length; } CFRange;

static const char *encoding_name(unsigned encoding)
{
	switch (encoding) {
	case 0x08000100: return "UTF-8";
	case 0x14000100: return "UTF-16LE";
	default: return NULL;
	}
}

/* Converts len bytes from one encoding to another into a new buffer; *out_len gets its length. */
static char *convert(const char *to, const char *from, const char *in, size_t len, size_t *out_len)
{
	iconv_t cd = iconv_open(to, from);
	if (cd == (iconv_t)-1) return NULL;
	size_t size = len * 4 + 4, left = size;
	char *out = calloc(1, size), *p = out, *src = (char *)in;
	if (iconv(cd, &src, &len, &p, &left) == (size_t)-1) { free(out); out = NULL; }
	iconv_close(cd);
	if (out) *out_len = size - left;
	return out;
}

static cfobject *cf_new(int type, const void *bytes, size_t len)
{
	cfobject *o = malloc(sizeof *o);
	o->type = type;
	o->length = len;
	o->bytes = malloc(len + 1);
	memcpy(o->bytes, bytes, len);
	o->bytes[len] = 0;
	return o;
}

cfobject *cfstring_from_utf8(const char *text) { return cf_new(CF_STRING, text, strlen(text)); }

void *CFDataCreate(void *allocator, const unsigned char *bytes, int length)
{
	return cf_new(CF_DATA, bytes, length);
}

void *CFStringCreateFromExternalRepresentation(void *allocator, cfobject *data, unsigned encoding)
{
	const char *name = encoding_name(encoding);
	size_t len;
	char *text;
	if (!data || data->type != CF_DATA || !name || !(text = convert("UTF-8", name, data->bytes, data->length, &len))) return NULL;
	cfobject *s = cf_new(CF_STRING, text, len);
	free(text);
	return s;
}

static char *utf16(cfobject *s, size_t *len)
{
	return convert("UTF-16LE", "UTF-8", s->bytes, s->length, len);
}

int CFStringGetLength(cfobject *s)
{
	size_t len = 0;
	free(utf16(s, &len));
	return len / 2;
}

int CFStringGetBytes(cfobject *s, CFRange range, unsigned encoding, unsigned char loss_byte, unsigned char external,
	unsigned char *buffer, int max_length, int *used_length)
{
	const char *name = encoding_name(encoding);
	size_t len = 0, out_len = 0;
	char *units = utf16(s, &len), *out = NULL;
	if (units && name && range.location >= 0 && (size_t)(range.location + range.length) * 2 <= len)
		out = convert(name, "UTF-16LE", units + range.location * 2, range.length * 2, &out_len);
	free(units);
	if (!out) return 0;
	if (out_len > (size_t)max_length) out_len = max_length;
	if (buffer) memcpy(buffer, out, out_len);
	if (used_length) *used_length = out_len;
	free(out);
	return range.length;
}
