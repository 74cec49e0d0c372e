/*
 * A stand-in for MAPI32.DLL, the Windows mail client's Simple MAPI library: not a mail client.
 * MAPISendMail appends each message, as text, to the file that the environment variable
 * MAPI_OUTBOX names. Built with gcc into a shared library named MAPI32.DLL beside the add-in,
 * where Mono finds it for MailMessage's Declare ... Lib "MAPI32.DLL".
 */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>

#define SUCCESS_SUCCESS 0
#define MAPI_E_FAILURE 2
#define MAPI_E_TOO_MANY_SESSIONS 8
#define MAPI_E_BAD_RECIPTYPE 15
#define MAPI_E_INVALID_SESSION 19
#define SESSIONS 64

typedef uint32_t ULONG;
typedef uintptr_t LHANDLE;

typedef struct {
    ULONG ulReserved, ulRecipClass;
    char *lpszName, *lpszAddress;
    ULONG ulEIDSize;
    void *lpEntryID;
} MapiRecipDesc;

typedef struct {
    ULONG ulReserved, flFlags, nPosition;
    char *lpszPathName, *lpszFileName;
    void *lpFileType;
} MapiFileDesc;

typedef struct {
    ULONG ulReserved;
    char *lpszSubject, *lpszNoteText, *lpszMessageType, *lpszDateReceived, *lpszConversationID;
    ULONG flFlags;
    MapiRecipDesc *lpOriginator;
    ULONG nRecipCount;
    MapiRecipDesc *lpRecips;
    ULONG nFileCount;
    MapiFileDesc *lpFiles;
} MapiMessage;

/* Session n is open while open[n - 1] is set; 0 is never handed out. */
static char open[SESSIONS];

static int handed_out(LHANDLE session)
{
    return session >= 1 && session <= SESSIONS && open[session - 1];
}

static const char *text(const char *s)
{
    return s ? s : "";
}

ULONG MAPILogon(uintptr_t ui, char *profile, char *password, ULONG flags, ULONG reserved, LHANDLE *session)
{
    for (int n = 0; n < SESSIONS; n++)
        if (!open[n]) {
            open[n] = 1;
            *session = n + 1;
            return SUCCESS_SUCCESS;
        }
    return MAPI_E_TOO_MANY_SESSIONS;
}

ULONG MAPILogoff(LHANDLE session, uintptr_t ui, ULONG flags, ULONG reserved)
{
    if (!handed_out(session))
        return MAPI_E_INVALID_SESSION;
    open[session - 1] = 0;
    return SUCCESS_SUCCESS;
}

ULONG MAPISendMail(LHANDLE session, uintptr_t ui, MapiMessage *message, ULONG flags, ULONG reserved)
{
    static const char *classes[] = { "From", "To", "Cc", "Bcc" };
    const char *outbox = getenv("MAPI_OUTBOX");
    FILE *f;

    if (!handed_out(session))
        return MAPI_E_INVALID_SESSION;
    for (ULONG i = 0; i < message->nRecipCount; i++)
        if (message->lpRecips[i].ulRecipClass > 3)
            return MAPI_E_BAD_RECIPTYPE;
    if (!outbox || !(f = fopen(outbox, "a")))
        return MAPI_E_FAILURE;
    if (message->lpOriginator)
        fprintf(f, "From: %s <%s>\n", text(message->lpOriginator->lpszName), text(message->lpOriginator->lpszAddress));
    for (ULONG i = 0; i < message->nRecipCount; i++) {
        MapiRecipDesc *r = &message->lpRecips[i];
        fprintf(f, "%s: %s <%s>\n", classes[r->ulRecipClass], text(r->lpszName), text(r->lpszAddress));
    }
    fprintf(f, "Subject: %s\n\n%s\n", text(message->lpszSubject), text(message->lpszNoteText));
    for (ULONG i = 0; i < message->nFileCount; i++)
        fprintf(f, "%s\n", text(message->lpFiles[i].lpszPathName));
    return fclose(f) == 0 ? SUCCESS_SUCCESS : MAPI_E_FAILURE;
}
