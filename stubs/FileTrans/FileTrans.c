/*
 * Stand-in for the scale maker's native library FileTrans.dll, which is a Windows DLL that can't be
 * had here. Built as libFileTrans.so, where Mono finds it for DllImport("FileTrans.dll"). Only the
 * functions that FileTrans_Csharp's Form1 calls: it connects to the scale over TCP, queues the
 * records and sends them one line each. Callbacks come on the calling thread, during the call.
 */
#include <arpa/inet.h>
#include <stdlib.h>
#include <string.h>
#include <sys/socket.h>
#include <unistd.h>

typedef int (*RecvEvent)(const char *ip, int scaleId, int result, int transType, int dataType, int model, const char *data);
typedef int (*StateEvent)(const char *ip, int scaleId, int state, const char *data);

enum { STATE_CONNECTED = 1, STATE_CONN_ERROR = 52, RESULT_OK = 1, RESULT_FAIL = 2, TRANS_DOWNLOAD = 3 };

static RecvEvent recvEvent;
static StateEvent stateEvent;
static char scaleIp[64];
static int scaleModel;
static int nextId;
static int scaleId;
static int sock = -1;
static char **queue;
static int queued;

int SetRecvEvent(RecvEvent callback)
{
    recvEvent = callback;
    return 1;
}

int SetStateEvent(StateEvent callback)
{
    stateEvent = callback;
    return 1;
}

/* Returns the scale id (1 or more) when the scale at ip:port answers, 0 when not. */
int ConnectionEx(const char *ip, int port, int id, int model, const char *version)
{
    struct sockaddr_in addr = { .sin_family = AF_INET, .sin_port = htons(port) };

    if (sock >= 0)
        close(sock);
    strncpy(scaleIp, ip, sizeof scaleIp - 1);
    scaleModel = model;
    sock = socket(AF_INET, SOCK_STREAM, 0);
    if (inet_pton(AF_INET, ip, &addr.sin_addr) != 1 || connect(sock, (struct sockaddr *)&addr, sizeof addr) != 0) {
        close(sock);
        sock = -1;
        scaleId = 0;
        if (stateEvent)
            stateEvent(scaleIp, 0, STATE_CONN_ERROR, "");
        return 0;
    }
    scaleId = ++nextId;
    if (stateEvent)
        stateEvent(scaleIp, scaleId, STATE_CONNECTED, "");
    return scaleId;
}

int ClearAddData(void)
{
    while (queued > 0)
        free(queue[--queued]);
    return 0;
}

int AddScaleData(int dataType, const char *data)
{
    queue = realloc(queue, (queued + 1) * sizeof *queue);
    queue[queued++] = strdup(data);
    return queued;
}

static int sendAll(const char *data, size_t length)
{
    while (length > 0) {
        ssize_t sent = send(sock, data, length, MSG_NOSIGNAL);
        if (sent <= 0)
            return 0;
        data += sent;
        length -= sent;
    }
    return 1;
}

/* Sends the queued records over the open connection, closes it, and reports the result. */
int StartSendData(int dataType)
{
    int ok = sock >= 0;

    for (int i = 0; ok && i < queued; i++)
        ok = sendAll(queue[i], strlen(queue[i])) && sendAll("\n", 1);
    if (sock >= 0)
        close(sock);
    sock = -1;
    if (recvEvent)
        recvEvent(scaleIp, scaleId, ok ? RESULT_OK : RESULT_FAIL, TRANS_DOWNLOAD, dataType, scaleModel, "");
    return ok ? 0 : -1;
}
