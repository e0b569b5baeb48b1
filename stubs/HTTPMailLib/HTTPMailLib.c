/* Stand-in for the mail server's native protocol engine HTTPMailLib.DLL, which can't be had here;
 * not the real engine. It answers each request with an echo of its request line and body, in the
 * request's Content-Type, and defers an ActiveSync Ping (Cmd=Ping): that answer is handed over
 * through GetEventResponseData after the event handler is called, a moment later, from another
 * thread. Built as a shared library by build.sh. */
#define _GNU_SOURCE
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

typedef void (*EventResponseHandler)(const char *Id);

struct Pending { char Id[32]; char *Response; intptr_t Length; int Result; struct Pending *Next; };
struct Event { char Id[32]; EventResponseHandler Handler; };

static int Running;
static unsigned LastId;
static struct Pending *Pendings;
static pthread_mutex_t Lock = PTHREAD_MUTEX_INITIALIZER;

void HTTPMailLib_Init(void) { Running = 1; }
void HTTPMailLib_Uninit(void) { Running = 0; }

/* The value of a header in the header block Head, or NULL; its length goes to Length. */
static const char *Header(const char *Head, const char *Name, int *Length)
{
    size_t n = strlen(Name);
    for (const char *Line = strstr(Head, "\r\n"); Line; Line = strstr(Line + 2, "\r\n"))
        if (strncasecmp(Line + 2, Name, n) == 0 && Line[2 + n] == ':') {
            const char *Value = Line + 3 + n + strspn(Line + 3 + n, " ");
            *Length = (int)strcspn(Value, "\r\n");
            return Value;
        }
    return NULL;
}

static void *RaiseEvent(void *Argument)
{
    struct Event *Event = Argument;
    usleep(500000);
    Event->Handler(Event->Id);
    free(Event);
    return NULL;
}

int ProcessHTTPMessage(const char *Request, int RequestLength, char **Response, intptr_t *ResponseLength,
                       EventResponseHandler Handler, int64_t MsgCmdPackPtr)
{
    (void)MsgCmdPackPtr;
    *Response = NULL;
    *ResponseLength = 0;
    if (!Running) return 0;

    const char *End = memmem(Request, RequestLength, "\r\n\r\n", 4);
    char *Head = strndup(Request, End ? (size_t)(End - Request) : (size_t)RequestLength);
    const char *Body = End ? End + 4 : Request + RequestLength;
    int n, LineLength = (int)strcspn(Head, "\r\n");
    const char *Value = Header(Head, "Content-Length", &n);
    long BodyLength = Value ? strtol(Value, NULL, 10) : 0;
    if (BodyLength > Request + RequestLength - Body) BodyLength = Request + RequestLength - Body;
    const char *Type = Header(Head, "Content-Type", &n);
    if (!Type) Type = "text/plain", n = 10;

    char *Answer = malloc(256 + n + LineLength + BodyLength);
    int k = sprintf(Answer, "HTTP/1.1 200 OK\r\nContent-Type: %.*s\r\nContent-Length: %ld\r\nServer: HTTPMailLib stand-in\r\n\r\n%.*s\r\n",
                    n, Type, LineLength + 2 + BodyLength, LineLength, Head);
    memcpy(Answer + k, Body, BodyLength);
    int Result = memmem(Type, n, "wbxml", 5) ? 10 : 1;
    char *Line = strndup(Head, LineLength);
    int Ping = strcasestr(Line, "Cmd=Ping") != NULL;
    free(Line);
    free(Head);
    if (!Ping) {
        *Response = Answer;
        *ResponseLength = k + BodyLength;
        return Result;
    }

    struct Pending *Parked = calloc(1, sizeof *Parked);
    struct Event *Event = calloc(1, sizeof *Event);
    pthread_mutex_lock(&Lock);
    snprintf(Parked->Id, sizeof Parked->Id, "Ping%u", ++LastId);
    Parked->Response = Answer;
    Parked->Length = k + BodyLength;
    Parked->Result = Result;
    Parked->Next = Pendings;
    Pendings = Parked;
    pthread_mutex_unlock(&Lock);
    strcpy(Event->Id, Parked->Id);
    Event->Handler = Handler;
    *Response = strdup(Parked->Id);
    *ResponseLength = (intptr_t)strlen(Parked->Id);
    pthread_t Thread;
    pthread_create(&Thread, NULL, RaiseEvent, Event);
    pthread_detach(Thread);
    return 11;
}

/* Hands over a deferred answer once; 0 for an Id it does not hold. */
int GetEventResponseData(const char *Id, char **Response, intptr_t *ResponseLength)
{
    struct Pending **p, *Found = NULL;
    pthread_mutex_lock(&Lock);
    for (p = &Pendings; *p; p = &(*p)->Next)
        if (strcmp((*p)->Id, Id) == 0) {
            Found = *p;
            *p = Found->Next;
            break;
        }
    pthread_mutex_unlock(&Lock);
    *Response = Found ? Found->Response : NULL;
    *ResponseLength = Found ? Found->Length : 0;
    int Result = Found ? Found->Result : 0;
    free(Found);
    return Result;
}

int FreeHTTPResponse(void *Response)
{
    free(Response);
    return 1;
}
