/* Stand-in for the controller boards' native socket library (Vallerix.Cmm.Socket.dll), the UDP
   calls that the IP setup (081, through 007's ClientUdp) makes. The board scan goes to 127.0.0.1
   only, where the IpSetupBoard stand-in answers; built as a shared library under that file name. */
#include <arpa/inet.h>
#include <errno.h>
#include <poll.h>
#include <stdio.h>
#include <string.h>
#include <sys/socket.h>
#include <unistd.h>

#define MAXUD 8
static int fds[MAXUD] = {-1, -1, -1, -1, -1, -1, -1, -1};
static int ports[MAXUD], timeouts[MAXUD];

static int sendto_board(int ud, const char *msg)
{
    struct sockaddr_in a;
    memset(&a, 0, sizeof a);
    a.sin_family = AF_INET;
    a.sin_port = htons((unsigned short)ports[ud]);
    a.sin_addr.s_addr = htonl(INADDR_LOOPBACK);
    return sendto(fds[ud], msg, strlen(msg), 0, (struct sockaddr *)&a, sizeof a) < 0 ? -errno : 0;
}

/* Waits for one datagram; returns its length, 0 on timeout, or -errno. */
static int receive(int ud, char *buf, int size, int ms)
{
    struct pollfd p = {fds[ud], POLLIN, 0};
    int r;
    do r = poll(&p, 1, ms); while (r < 0 && errno == EINTR); /* the runtime's signals */
    if (r <= 0) return r < 0 ? -errno : 0;
    r = recv(fds[ud], buf, size - 1, 0);
    if (r < 0) return -errno;
    buf[r] = 0;
    return r;
}

int UmacUDPOpen(int port, int htimeout)
{
    int ud, fd;
    for (ud = 0; ud < MAXUD && fds[ud] >= 0; ud++);
    if (ud == MAXUD) return -EMFILE;
    fd = socket(AF_INET, SOCK_DGRAM, 0);
    if (fd < 0) return -errno;
    fds[ud] = fd;
    ports[ud] = port;
    timeouts[ud] = htimeout;
    return ud;
}

/* Sends a scan and collects one "mac\tnetmask\tip\tport\n" line per answering board until no board
   answers for a while; returns the length of the text written to s. */
int UmacUDPGetComms(int ud, char *s)
{
    char line[256];
    int n = 0, r, wait = timeouts[ud] < 500 ? timeouts[ud] : 500;
    if (ud < 0 || ud >= MAXUD || fds[ud] < 0) return -EBADF;
    if ((r = sendto_board(ud, "SCAN")) < 0) return r;
    while ((r = receive(ud, line, sizeof line, wait)) > 0) {
        memcpy(s + n, line, r);
        n += r;
    }
    s[n] = 0;
    return r < 0 ? r : n;
}

/* Stores address, netmask and port in the board with that MAC; 0 when it acknowledged. */
int UmacUDPSetComm(int ud, const char *ipaddr, const char *subnet, const char *macaddr, int port)
{
    char msg[256], ack[64];
    int r;
    if (ud < 0 || ud >= MAXUD || fds[ud] < 0) return -EBADF;
    snprintf(msg, sizeof msg, "SET\t%s\t%s\t%s\t%d", macaddr, subnet, ipaddr, port);
    if ((r = sendto_board(ud, msg)) < 0) return r;
    r = receive(ud, ack, sizeof ack, timeouts[ud]);
    if (r < 0) return r;
    return r > 0 && strcmp(ack, "OK") == 0 ? 0 : -ETIMEDOUT;
}

int UmacUDPClose(int ud)
{
    if (ud < 0 || ud >= MAXUD || fds[ud] < 0) return -EBADF;
    close(fds[ud]);
    fds[ud] = -1;
    return 0;
}

int UmacSockErrToString(int errcode, char *errstr)
{
    const char *t = errcode == -ETIMEDOUT ? "no board answered" : strerror(-errcode);
    strncpy(errstr, t, 199);
    return (int)strlen(errstr);
}

int UmacSockGetErrorString(int ud, int errcode, char *errstr)
{
    return UmacSockErrToString(errcode, errstr);
}
