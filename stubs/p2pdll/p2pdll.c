/* Stand-in for p2pdll.dll, the vendor's native P2P download library, which cannot be had. It holds
 * only the functions that P2PDownload calls. There is no P2P network here: NdP2PInit claims
 * the client port (it listens there, serving no peers), NdP2PDown fetches the URL from its own
 * server with libcurl (a file:// URL copies the file) and returns the E_DOWN_RESULT codes, and a
 * finished file stays in the seeding list until NdP2PStopSeedPath or NdP2PEnd. No progress
 * message is posted to the hwnd: under Mono there is no Windows message queue to post it to. */
#include <errno.h>
#include <pthread.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <unistd.h>
#include <netinet/in.h>
#include <sys/socket.h>
#include <curl/curl.h>

/* E_DOWN_RESULT */
enum {
    e_success = 1, e_fail = 0, e_stop = -199, e_no_init = -198, e_id_equal = -197,
    e_url_size = -192, e_url_fmt = -191, e_check_dir = -190, e_file_new_fail = -187,
    e_file_rename = -183, e_space_no_enough = -182, e_save_data = -181
};

typedef struct task { int id; volatile int stop; struct task *next; } task;
typedef struct seed { char *path; struct seed *next; } seed;

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static pthread_cond_t ended = PTHREAD_COND_INITIALIZER; /* a download has left the task list */
static int listen_fd = -1; /* -1 until NdP2PInit */
static task *tasks;
static seed *seeds;

/* Listens on the client port as the P2P client would; the server (the vendor's P2P tracker) and
 * the seed folder belong to the P2P network, which is not here. */
int NdP2PInit(const char *sServerUrl, int port, const char *szCfgPath) {
    struct sockaddr_in addr = { 0 };
    int fd, one = 1, ret = 1;
    pthread_mutex_lock(&lock);
    if (listen_fd < 0) {
        curl_global_init(CURL_GLOBAL_DEFAULT);
        addr.sin_family = AF_INET;
        addr.sin_addr.s_addr = htonl(INADDR_ANY);
        addr.sin_port = htons((unsigned short)port);
        fd = socket(AF_INET, SOCK_STREAM, 0);
        if (fd < 0 || setsockopt(fd, SOL_SOCKET, SO_REUSEADDR, &one, sizeof one) != 0 || bind(fd, (struct sockaddr *)&addr, sizeof addr) != 0 || listen(fd, 16) != 0) {
            if (fd >= 0) close(fd);
            ret = e_fail;
        } else listen_fd = fd;
    }
    pthread_mutex_unlock(&lock);
    return ret;
}

static int running(int id) {
    for (task *t = tasks; t; t = t->next)
        if (t->id == id) return 1;
    return 0;
}

/* Stops every running download and waits until each has returned e_stop, drops the seeding list
 * and frees the port. */
int NdP2PEnd(void) {
    pthread_mutex_lock(&lock);
    for (task *t = tasks; t; t = t->next) t->stop = 1;
    while (tasks) pthread_cond_wait(&ended, &lock);
    while (seeds) {
        seed *s = seeds;
        seeds = s->next;
        free(s->path);
        free(s);
    }
    if (listen_fd >= 0) close(listen_fd);
    listen_fd = -1;
    pthread_mutex_unlock(&lock);
    return 1;
}

/* Stops the running download nID and waits until it has returned e_stop. Both lStop values
 * (STOP_DOWN, STOP_ALL) end the one download: it has no P2P peers to keep. */
int NdP2PStop(int nID, int lStop) {
    int ret = 0;
    pthread_mutex_lock(&lock);
    for (task *t = tasks; t; t = t->next)
        if (t->id == nID) { t->stop = 1; ret = 1; }
    while (running(nID)) pthread_cond_wait(&ended, &lock);
    pthread_mutex_unlock(&lock);
    return ret;
}

int NdP2PStopSeedPath(const char *szPath) {
    int ret = 0;
    pthread_mutex_lock(&lock);
    for (seed **p = &seeds; *p; p = &(*p)->next) {
        if (strcmp((*p)->path, szPath) == 0) {
            seed *s = *p;
            *p = s->next;
            free(s->path);
            free(s);
            ret = 1;
            break;
        }
    }
    pthread_mutex_unlock(&lock);
    return ret;
}

/* Keeps a finished file in the seeding list, once. Called with the lock held. */
static void add_seed(const char *path) {
    seed *s;
    for (s = seeds; s; s = s->next)
        if (strcmp(s->path, path) == 0) return;
    if (!(s = malloc(sizeof *s))) return;
    if (!(s->path = strdup(path))) {
        free(s);
        return;
    }
    s->next = seeds;
    seeds = s;
}

typedef struct { FILE *file; task *task; int error; } transfer;

static size_t write_data(char *data, size_t size, size_t n, void *arg) {
    transfer *x = arg;
    size_t done = fwrite(data, size, n, x->file);
    if (done < n) x->error = errno;
    return done * size;
}

static int check_stop(void *arg, curl_off_t dltotal, curl_off_t dlnow, curl_off_t ultotal, curl_off_t ulnow) {
    return ((transfer *)arg)->task->stop;
}

/* Creates the folder that holds path, with its parents. */
static int make_dirs(const char *path) {
    char dir[4096];
    size_t len = strlen(path);
    if (len >= sizeof dir) return 0;
    memcpy(dir, path, len + 1);
    for (char *p = dir + 1; *p; p++) {
        if (*p != '/') continue;
        *p = 0;
        if (mkdir(dir, 0777) != 0 && errno != EEXIST) return 0;
        *p = '/';
    }
    return 1;
}

static int fetch(const char *url, const char *tmp, task *t) {
    transfer x = { NULL, t, 0 };
    CURLU *u = curl_url();
    CURL *curl;
    CURLcode rc;
    int ret = e_success;
    if (curl_url_set(u, CURLUPART_URL, url, 0) != CURLUE_OK) {
        curl_url_cleanup(u);
        return e_url_fmt;
    }
    if (!(x.file = fopen(tmp, "wb"))) {
        curl_url_cleanup(u);
        return e_file_new_fail;
    }
    curl = curl_easy_init();
    curl_easy_setopt(curl, CURLOPT_CURLU, u);
    curl_easy_setopt(curl, CURLOPT_FOLLOWLOCATION, 1L);
    curl_easy_setopt(curl, CURLOPT_FAILONERROR, 1L);
    curl_easy_setopt(curl, CURLOPT_NOSIGNAL, 1L);
    curl_easy_setopt(curl, CURLOPT_WRITEFUNCTION, write_data);
    curl_easy_setopt(curl, CURLOPT_WRITEDATA, &x);
    curl_easy_setopt(curl, CURLOPT_NOPROGRESS, 0L);
    curl_easy_setopt(curl, CURLOPT_XFERINFOFUNCTION, check_stop);
    curl_easy_setopt(curl, CURLOPT_XFERINFODATA, &x);
    rc = curl_easy_perform(curl);
    curl_easy_cleanup(curl);
    curl_url_cleanup(u);
    if (fclose(x.file) != 0 && rc == CURLE_OK) rc = CURLE_WRITE_ERROR, x.error = errno;
    switch (rc) {
    case CURLE_OK: break;
    case CURLE_ABORTED_BY_CALLBACK: ret = e_stop; break;
    case CURLE_WRITE_ERROR: ret = x.error == ENOSPC ? e_space_no_enough : e_save_data; break;
    case CURLE_URL_MALFORMAT: case CURLE_UNSUPPORTED_PROTOCOL: ret = e_url_fmt; break;
    default: ret = e_url_size; break; /* the server or the file could not be reached */
    }
    return ret;
}

/* Downloads szUrl to szPath through a temporary file beside it, and blocks until it is done.
 * nForce, hwnd, pMem and nFreq steer the vendor's P2P and progress messages, which are not here. */
int NdP2PDown(const char *szUrl, const char *szPath, int nID, int nForce, void *hwnd, void *pMem, int nFreq) {
    task t = { nID, 0, NULL };
    char tmp[4096];
    int ret;
    if (!szUrl || !szPath || snprintf(tmp, sizeof tmp, "%s.p2ptmp", szPath) >= (int)sizeof tmp) return e_fail;
    pthread_mutex_lock(&lock);
    ret = listen_fd < 0 ? e_no_init : e_success;
    if (ret == e_success && running(nID)) ret = e_id_equal;
    if (ret == e_success) {
        t.next = tasks;
        tasks = &t;
    }
    pthread_mutex_unlock(&lock);
    if (ret != e_success) return ret;

    ret = make_dirs(szPath) ? fetch(szUrl, tmp, &t) : e_check_dir;

    pthread_mutex_lock(&lock);
    if (ret == e_success && t.stop) ret = e_stop;
    if (ret == e_success && rename(tmp, szPath) != 0) ret = e_file_rename;
    if (ret == e_success) add_seed(szPath);
    for (task **p = &tasks; *p; p = &(*p)->next)
        if (*p == &t) { *p = t.next; break; }
    pthread_cond_broadcast(&ended);
    pthread_mutex_unlock(&lock);
    if (ret != e_success) unlink(tmp);
    return ret;
}
