/* Stand-in for the controller boards' native socket library (Vallerix.Cmm.Socket.dll): the UDP
   calls that the IP setup (081, through 007's ClientUdp) makes, and the calls of the controller
   link (030 PmacEthernet through 007's Client). The board scan goes to 127.0.0.1 only, where the
   IpSetupBoard stand-in answers; the controller link is a TCP connection to the address and port
   of the connection settings, where the PmacController stand-in keeps the controller's state.
   Built as a shared library under that file name. */
#include <arpa/inet.h>
#include <errno.h>
#include <poll.h>
#include <stdio.h>
#include <string.h>
#include <sys/socket.h>
#include <netinet/in.h>
#include <netinet/tcp.h>
#include <stdlib.h>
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

/* The controller link: each call is one request [op, length, bytes] and one answer [result,
   length, bytes] on the TCP connection (ints in the machine's byte order, as the stand-in is on
   the same machine). */
enum { OP_RESPONSE = 1, OP_WRITEBUFFER, OP_FLUSH, OP_SENDMOVES, OP_PROBEPOINTS, OP_CAASTATUS };
#define RECORD 100 /* tMovePoint and tProbePoint: 11 doubles and 3 ints, packed */
static int socks[MAXUD] = {-1, -1, -1, -1, -1, -1, -1, -1};

static int io(int fd, void *buf, int len, int out)
{
    char *p = buf;
    while (len > 0) {
        int r = out ? (int)send(fd, p, len, MSG_NOSIGNAL) : (int)recv(fd, p, len, 0);
        if (r < 0 && errno == EINTR) continue;
        if (r <= 0) return r < 0 ? -errno : -ECONNRESET;
        p += r;
        len -= r;
    }
    return 0;
}

/* Sends one request and reads the answer's bytes into in (at most max, the rest is dropped);
   returns the answer's result. */
static int call(int ud, int op, const void *data, int len, void *in, int max)
{
    int head[2] = {op, len}, r, n;
    char c;
    if (ud < 0 || ud >= MAXUD || socks[ud] < 0) return -EBADF;
    if ((r = io(socks[ud], head, sizeof head, 1)) < 0 || (r = io(socks[ud], (void *)data, len, 1)) < 0 ||
        (r = io(socks[ud], head, sizeof head, 0)) < 0) return r;
    n = head[1] < max ? head[1] : max;
    if ((r = io(socks[ud], in, n, 0)) < 0) return r;
    for (; n < head[1]; n++)
        if ((r = io(socks[ud], &c, 1, 0)) < 0) return r;
    return head[0];
}

int UmacSockOpen(const char *ip, int port, int htimeout, int ptimeout)
{
    struct sockaddr_in a;
    struct timeval t = {htimeout / 1000, htimeout % 1000 * 1000};
    int ud, fd, one = 1;
    for (ud = 0; ud < MAXUD && socks[ud] >= 0; ud++);
    if (ud == MAXUD) return -EMFILE;
    memset(&a, 0, sizeof a);
    a.sin_family = AF_INET;
    a.sin_port = htons((unsigned short)port);
    if (inet_pton(AF_INET, ip, &a.sin_addr) != 1) return -EINVAL;
    if ((fd = socket(AF_INET, SOCK_STREAM, 0)) < 0) return -errno;
    setsockopt(fd, SOL_SOCKET, SO_RCVTIMEO, &t, sizeof t);
    setsockopt(fd, SOL_SOCKET, SO_SNDTIMEO, &t, sizeof t);
    setsockopt(fd, IPPROTO_TCP, TCP_NODELAY, &one, sizeof one);
    if (connect(fd, (struct sockaddr *)&a, sizeof a) < 0) {
        int e = -errno;
        close(fd);
        return e;
    }
    socks[ud] = fd;
    return ud;
}

int UmacSockClose(int ud)
{
    if (ud < 0 || ud >= MAXUD || socks[ud] < 0) return -EBADF;
    close(socks[ud]);
    socks[ud] = -1;
    return 0;
}

int UmacSockGetResponse(int ud, const char *outstr, char *response, int maxchar)
{
    return call(ud, OP_RESPONSE, outstr, (int)strlen(outstr), response, maxchar);
}

int UmacSockWriteBuffer(int ud, const char *outstr)
{
    return call(ud, OP_WRITEBUFFER, outstr, (int)strlen(outstr), NULL, 0);
}

int UmacSockFlush(int ud)
{
    return call(ud, OP_FLUSH, NULL, 0, NULL, 0);
}

int UmacSockSendMoves(int ud, const void *mps, int length)
{
    return call(ud, OP_SENDMOVES, mps, length * RECORD, NULL, 0);
}

int UmacSockGetProbePoints(int ud, void *pps, int length)
{
    return call(ud, OP_PROBEPOINTS, &length, sizeof length, pps, length * RECORD);
}

int UmacSockCAAStatus(int ud)
{
    return call(ud, OP_CAASTATUS, NULL, 0, NULL, 0);
}
