/*
 * Stand-in for wininet.dll's InternetGetConnectedState, which does not exist outside Windows.
 * True when this machine has a network interface up, loopback included, so that a server on
 * 127.0.0.1 counts as reachable; the flags say a LAN connection (INTERNET_CONNECTION_LAN).
 */
#include <ifaddrs.h>
#include <net/if.h>

int InternetGetConnectedState(int *flags, int reserved)
{
    struct ifaddrs *list, *i;
    int up = 0;
    (void)reserved;
    if (getifaddrs(&list) != 0) return 0;
    for (i = list; i; i = i->ifa_next)
        if (i->ifa_flags & IFF_UP) up = 1;
    freeifaddrs(list);
    if (flags) *flags = up ? 0x02 : 0;
    return up;
}
