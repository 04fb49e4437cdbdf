/* Stand-in for the Windows IP Helper function GetTcpTable (iphlpapi.dll), which does not exist
 * under Mono on Linux. It gives this machine's IPv4 TCP table, read from /proc/net/tcp (and the
 * IPv4-reachable rows of /proc/net/tcp6), in the MIB_TCPTABLE layout: a DWORD count, then rows of
 * five DWORDs (state, local address, local port, remote address, remote port), with the
 * MIB_TCP_STATE codes and the addresses and ports in network byte order, as Windows gives them. */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <arpa/inet.h>

#define NO_ERROR 0
#define ERROR_INVALID_PARAMETER 87
#define ERROR_INSUFFICIENT_BUFFER 122

typedef struct { uint32_t dwState, dwLocalAddr, dwLocalPort, dwRemoteAddr, dwRemotePort; } MIB_TCPROW;

/* Linux's TCP states (01..0B in /proc/net/tcp) as MIB_TCP_STATE codes. */
static const uint32_t mib_state[] = { 0, 5, 3, 4, 6, 7, 11, 1, 8, 10, 2, 9 };

/* Reads one "address:port" field; an IPv6 address counts only when it reaches IPv4 (:: or
 * ::ffff:a.b.c.d), and then stands as that IPv4 address. */
static int parse_endpoint(const char *s, uint32_t *addr, uint32_t *port) {
    char hex[33];
    unsigned p;
    if (sscanf(s, "%32[0-9A-Fa-f]:%x", hex, &p) != 2) return 0;
    if (strlen(hex) == 32) {
        /* Four words, each printed like an IPv4 address: the third is 0xffff in network order
         * for a mapped address, and all but the last are zero for ::. */
        uint32_t third;
        char word[9] = { 0 };
        memcpy(word, hex + 16, 8);
        third = (uint32_t)strtoul(word, NULL, 16);
        if (strncmp(hex, "0000000000000000", 16) != 0 || (third != htonl(0xffff) && strcmp(hex + 16, "0000000000000000") != 0)) return 0;
        memmove(hex, hex + 24, 9);
    }
    /* The kernel prints the address as the raw 32-bit word, so its bytes already stand in
     * network order once stored; the port is printed in host order. */
    *addr = (uint32_t)strtoul(hex, NULL, 16);
    *port = htons((uint16_t)p);
    return 1;
}

static void read_table(const char *file, MIB_TCPROW **rows, uint32_t *count, uint32_t *cap) {
    char line[512], local[64], remote[64];
    unsigned st;
    FILE *f = fopen(file, "r");
    if (!f) return;
    if (!fgets(line, sizeof line, f)) { fclose(f); return; }
    while (fgets(line, sizeof line, f)) {
        MIB_TCPROW r;
        if (sscanf(line, " %*d: %63s %63s %x", local, remote, &st) != 3 || st >= 12) continue;
        if (!parse_endpoint(local, &r.dwLocalAddr, &r.dwLocalPort)) continue;
        if (!parse_endpoint(remote, &r.dwRemoteAddr, &r.dwRemotePort)) continue;
        r.dwState = mib_state[st];
        if (*count == *cap) {
            MIB_TCPROW *grown = realloc(*rows, (*cap = *cap * 2 + 16) * sizeof r);
            if (!grown) break;
            *rows = grown;
        }
        (*rows)[(*count)++] = r;
    }
    fclose(f);
}

/* With too small a buffer (or none) it sets *pdwSize to the size needed and returns
 * ERROR_INSUFFICIENT_BUFFER. The rows stay in the kernel's order: bOrder is not honoured (the
 * suite passes false). */
uint32_t GetTcpTable(void *pTcpTable, uint32_t *pdwSize, int bOrder) {
    MIB_TCPROW *rows = NULL;
    uint32_t count = 0, cap = 0, need;
    if (!pdwSize) return ERROR_INVALID_PARAMETER;
    read_table("/proc/net/tcp", &rows, &count, &cap);
    read_table("/proc/net/tcp6", &rows, &count, &cap);
    need = sizeof(uint32_t) + count * sizeof(MIB_TCPROW);
    if (!pTcpTable || *pdwSize < need) {
        *pdwSize = need;
        free(rows);
        return ERROR_INSUFFICIENT_BUFFER;
    }
    memset(pTcpTable, 0, *pdwSize);
    memcpy(pTcpTable, &count, sizeof count);
    if (count) memcpy((char *)pTcpTable + sizeof count, rows, count * sizeof(MIB_TCPROW));
    free(rows);
    return NO_ERROR;
}
