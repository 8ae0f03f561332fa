/* Stand-in for Windows' wininet.dll, which can't be had here: only InternetGetConnectedState, which
   PriviNex calls. Connected means a network interface other than loopback is up. Built as
   libwininet.so beside PriviNex.exe, where Mono finds it for "wininet.dll". */
#include <ifaddrs.h>
#include <net/if.h>

#define INTERNET_CONNECTION_LAN 0x02

int InternetGetConnectedState(int *flags, int reserved)
{
    struct ifaddrs *all, *i;
    int up = 0;
    if (getifaddrs(&all) == 0) {
        for (i = all; i; i = i->ifa_next)
            if ((i->ifa_flags & IFF_UP) && !(i->ifa_flags & IFF_LOOPBACK))
                up = 1;
        freeifaddrs(all);
    }
    *flags = up ? INTERNET_CONNECTION_LAN : 0;
    return up;
}
