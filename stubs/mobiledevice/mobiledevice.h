/* Shared by the stand-in's two parts (mobiledevice.c, corefoundation.c): its CoreFoundation objects. */
#include <stddef.h>

enum { CF_DATA = 1, CF_STRING = 2 };
typedef struct { int type; size_t length; char *bytes; } cfobject; /* a CFString's bytes are UTF-8 */

cfobject *cfstring_from_utf8(const char *text);
