/* Stand-in for Apple's MobileDevice library (iTunesMobileDevice.dll) and a phone, for the functions that
 * PriviZoMobileiPhone's iPhone declares and calls. Not Apple's code: a plain replacement that serves a
 * folder of this machine as the phone.
 * - The folder named by the environment variable PHONE_ROOT (read when iPhone subscribes) is the phone's
 *   file system root; while it does not exist no device is reported. A watcher thread reports the folder
 *   appearing (connected) or disappearing (disconnected); a phone already there is reported at once.
 * - Its file "device.values" gives the device's values, one "Key=Value" a line with lockdown's key names
 *   (SerialNumber=..., ProductVersion=3.1.2, DeviceName=..., ProductType=iPhone2,1, UniqueDeviceID=...).
 * - The file service (AFC) works on the folder for real.
 * - The jailbroken phone's daemon is played only as far as taking what it is given: a file written into
 *   its command folder or one of its installer drop-offs is removed when closed, and its path and what it
 *   said are appended to daemon.log in the folder. Nothing is carried out. DFU/recovery never occur. */
#include <dirent.h>
#include <errno.h>
#include <limits.h>
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <unistd.h>
#include "mobiledevice.h"

enum { AFC_OK = 0, AFC_NOT_FOUND = 8, AFC_IO_ERROR = 4, AFC_BAD_ARGUMENT = 7 };

typedef struct { char root[PATH_MAX]; int present; } device;
typedef struct { device *dev; unsigned msg; } notification_info;
typedef void (*notification_callback)(notification_info *info);
typedef struct { device *dev; notification_callback callback; } subscription;

/* What the daemon takes: its command folder and the installer drop-offs, as phone paths. */
static const char *daemon_dropoffs[] = {
	"/private/var/root/Media/ndDaemon/cmd/",
	"/private/var/root/Media/ndDaemon/installer/dropoff.plist",
	"/private/var/root/Media/ndDaemon/deb/debpickup",
	"/private/var/root/Media/ndDaemon/ipa/ipa_install",
	"/private/var/root/Media/PXL/Dropoff/PxlPickup",
};

static int is_dir(const char *path)
{
	struct stat st;
	return stat(path, &st) == 0 && S_ISDIR(st.st_mode);
}

static void host_path(device *dev, const char *path, char *out)
{
	snprintf(out, PATH_MAX, "%s/%s", dev->root, path);
}

static void notify(subscription *s, int present)
{
	notification_info info = { s->dev, present ? 1 : 2 };
	s->dev->present = present;
	s->callback(&info);
}

static void *notify_change(void *arg)
{
	subscription *s = arg;
	notify(s, !s->dev->present);
	return NULL;
}

/* Reports each change from a short-lived thread of its own, so that the watcher never runs managed code
 * and the runtime that the callback attaches to has no long-lived thread of this library to wait for. */
static void *watch(void *arg)
{
	subscription *s = arg;
	pthread_t thread;
	for (;;) {
		usleep(200000);
		if (is_dir(s->dev->root) != s->dev->present && !pthread_create(&thread, NULL, notify_change, s))
			pthread_join(thread, NULL);
	}
	return NULL;
}

int AMDeviceNotificationSubscribe(notification_callback callback, unsigned unused1, unsigned unused2, unsigned unused3, void **notification)
{
	const char *root = getenv("PHONE_ROOT");
	subscription *s = calloc(1, sizeof *s);
	pthread_t thread;
	s->dev = calloc(1, sizeof *s->dev);
	s->callback = callback;
	*notification = s;
	if (!root || !*root) return 0;
	snprintf(s->dev->root, PATH_MAX, "%s", root);
	if (is_dir(root)) notify(s, 1);
	pthread_create(&thread, NULL, watch, s);
	pthread_detach(thread);
	return 0;
}

int AMRestoreRegisterForDeviceNotifications(void *dfu_connect, void *recovery_connect, void *dfu_disconnect, void *recovery_disconnect, unsigned unknown, void *user_info)
{
	return 0;
}

int AMDeviceConnect(device *dev) { return dev && is_dir(dev->root) ? 0 : -1; }
int AMDeviceIsPaired(device *dev) { return 1; }
int AMDeviceValidatePairing(device *dev) { return 0; }
int AMDeviceStartSession(device *dev) { return 0; }

/* The value of key in the folder's device.values, or NULL when it has none. */
void *AMDeviceCopyValue(device *dev, void *domain, cfobject *key)
{
	char path[PATH_MAX], line[1024];
	cfobject *value = NULL;
	if (!key || key->type != CF_STRING) return NULL;
	host_path(dev, "device.values", path);
	FILE *f = fopen(path, "r");
	while (f && !value && fgets(line, sizeof line, f)) {
		line[strcspn(line, "\r\n")] = 0;
		char *eq = strchr(line, '=');
		if (eq && (size_t)(eq - line) == key->length && !strncmp(line, key->bytes, key->length))
			value = cfstring_from_utf8(eq + 1);
	}
	if (f) fclose(f);
	return value;
}

/* Only the file service is served; its connection is the device itself. */
int AMDeviceStartService(device *dev, cfobject *name, void **handle, void *unknown)
{
	if (!name || name->type != CF_STRING || strcmp(name->bytes, "com.apple.afc")) return -1;
	*handle = dev;
	return 0;
}

int AFCConnectionOpen(void *handle, unsigned io_timeout, void **conn)
{
	*conn = handle;
	return handle ? AFC_OK : AFC_BAD_ARGUMENT;
}

typedef struct { char keys[4][16], values[4][32]; int count, next; } file_info;

int AFCFileInfoOpen(device *conn, const char *path, file_info **info)
{
	char p[PATH_MAX];
	struct stat st;
	if (!conn) return AFC_BAD_ARGUMENT;
	host_path(conn, path, p);
	if (lstat(p, &st)) return AFC_NOT_FOUND;
	file_info *fi = calloc(1, sizeof *fi);
	const char *fmt = S_ISDIR(st.st_mode) ? "S_IFDIR" : S_ISLNK(st.st_mode) ? "S_IFLNK" : "S_IFREG";
	snprintf(fi->keys[0], 16, "st_size"); snprintf(fi->values[0], 32, "%lld", (long long)st.st_size);
	snprintf(fi->keys[1], 16, "st_blocks"); snprintf(fi->values[1], 32, "%lld", (long long)st.st_blocks);
	snprintf(fi->keys[2], 16, "st_nlink"); snprintf(fi->values[2], 32, "%lu", (unsigned long)st.st_nlink);
	snprintf(fi->keys[3], 16, "st_ifmt"); snprintf(fi->values[3], 32, "%s", fmt);
	fi->count = 4;
	*info = fi;
	return AFC_OK;
}

int AFCKeyValueRead(file_info *info, char **key, char **value)
{
	if (info->next < info->count) {
		*key = info->keys[info->next];
		*value = info->values[info->next++];
	} else {
		*key = *value = NULL;
	}
	return AFC_OK;
}

int AFCKeyValueClose(file_info *info)
{
	free(info);
	return AFC_OK;
}

int AFCDirectoryOpen(device *conn, const char *path, DIR **dir)
{
	char p[PATH_MAX];
	if (!conn) return AFC_BAD_ARGUMENT;
	host_path(conn, path, p);
	return (*dir = opendir(p)) ? AFC_OK : AFC_NOT_FOUND;
}

int AFCDirectoryRead(device *conn, DIR *dir, char **name)
{
	struct dirent *entry = readdir(dir);
	*name = entry ? entry->d_name : NULL;
	return AFC_OK;
}

int AFCDirectoryClose(device *conn, DIR *dir)
{
	closedir(dir);
	return AFC_OK;
}

/* Makes the directory with any missing parents. */
int AFCDirectoryCreate(device *conn, const char *path)
{
	char p[PATH_MAX];
	if (!conn) return AFC_BAD_ARGUMENT;
	host_path(conn, path, p);
	for (char *slash = strchr(p + strlen(conn->root) + 1, '/'); slash; slash = strchr(slash + 1, '/')) {
		*slash = 0;
		mkdir(p, 0755);
		*slash = '/';
	}
	return mkdir(p, 0755) == 0 || errno == EEXIST ? AFC_OK : AFC_IO_ERROR;
}

int AFCRemovePath(device *conn, const char *path)
{
	char p[PATH_MAX];
	if (!conn) return AFC_BAD_ARGUMENT;
	host_path(conn, path, p);
	return remove(p) == 0 ? AFC_OK : AFC_NOT_FOUND;
}

typedef struct { FILE *f; device *dev; char path[PATH_MAX]; int writing; } open_file;

int AFCFileRefOpen(device *conn, const char *path, int mode, int64_t *ref)
{
	char p[PATH_MAX];
	if (!conn || (mode != 1 && mode != 3)) return AFC_BAD_ARGUMENT;
	host_path(conn, path, p);
	FILE *f = fopen(p, mode == 1 ? "rb" : "wb");
	if (!f) return AFC_NOT_FOUND;
	open_file *of = calloc(1, sizeof *of);
	of->f = f;
	of->dev = conn;
	of->writing = mode == 3;
	snprintf(of->path, PATH_MAX, "%s", path);
	*ref = (int64_t)(intptr_t)of;
	return AFC_OK;
}

int AFCFileRefRead(device *conn, int64_t ref, void *buffer, unsigned *len)
{
	open_file *of = (open_file *)(intptr_t)ref;
	*len = fread(buffer, 1, *len, of->f);
	return ferror(of->f) ? AFC_IO_ERROR : AFC_OK;
}

int AFCFileRefWrite(device *conn, int64_t ref, const void *buffer, unsigned len)
{
	open_file *of = (open_file *)(intptr_t)ref;
	return fwrite(buffer, 1, len, of->f) == len ? AFC_OK : AFC_IO_ERROR;
}

/* The daemon takes a command or drop-off file: appends its path and text to daemon.log, removes it. */
static void daemon_take(device *dev, const char *path)
{
	char p[PATH_MAX], log[PATH_MAX], buf[4096];
	size_t n;
	host_path(dev, path, p);
	host_path(dev, "daemon.log", log);
	FILE *in = fopen(p, "rb"), *out = fopen(log, "ab");
	if (in && out) {
		fprintf(out, "%s\n", path);
		while ((n = fread(buf, 1, sizeof buf, in)) > 0) fwrite(buf, 1, n, out);
		fputs("\n", out);
	}
	if (in) fclose(in);
	if (out) fclose(out);
	remove(p);
}

int AFCFileRefClose(device *conn, int64_t ref)
{
	open_file *of = (open_file *)(intptr_t)ref;
	fclose(of->f);
	for (size_t i = 0; of->writing && i < sizeof daemon_dropoffs / sizeof *daemon_dropoffs; i++)
		if (!strncmp(of->path, daemon_dropoffs[i], strlen(daemon_dropoffs[i]))) {
			daemon_take(of->dev, of->path);
			break;
		}
	free(of);
	return AFC_OK;
}
