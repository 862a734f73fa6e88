/* Stands in for the mail client's Simple MAPI (MAPI32.DLL's MAPISendMail): instead of opening a
   mail window it writes the message (recipients, subject, body) to a new file mail-XXXXXX.txt in
   the folder named by the environment variable GEODESIX_MAIL_DIR (default: the temp folder). */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

/* The records of MAPI.H, with Windows' 32-bit ULONG. */
typedef struct {
  uint32_t ulReserved, ulRecipClass;
  char *lpszName, *lpszAddress;
  uint32_t ulEIDSize;
  void *lpEntryID;
} MapiRecipDesc;

typedef struct {
  uint32_t ulReserved;
  char *lpszSubject, *lpszNoteText, *lpszMessageType, *lpszDateReceived, *lpszConversationID;
  uint32_t flFlags;
  MapiRecipDesc *lpOriginator;
  uint32_t nRecipCount;
  MapiRecipDesc *lpRecips;
  uint32_t nFileCount;
  void *lpFiles;
} MapiMessage;

#define SUCCESS_SUCCESS 0
#define MAPI_E_FAILURE 2

uint32_t MAPISendMail(uintptr_t session, uintptr_t uiParam, MapiMessage *message, uint32_t flags, uint32_t reserved)
{
  static const char *kinds[] = { "From", "To", "Cc", "Bcc" };
  const char *dir = getenv("GEODESIX_MAIL_DIR");
  char path[4096];
  if (dir == NULL || *dir == '\0') dir = getenv("TMPDIR");
  if (dir == NULL || *dir == '\0') dir = "/tmp";
  snprintf(path, sizeof path, "%s/mail-XXXXXX.txt", dir);
  int fd = mkstemps(path, 4);
  if (fd < 0) return MAPI_E_FAILURE;
  FILE *f = fdopen(fd, "w");
  if (f == NULL) { close(fd); return MAPI_E_FAILURE; }
  for (uint32_t i = 0; i < message->nRecipCount; i++) {
    MapiRecipDesc *r = &message->lpRecips[i];
    const char *address = r->lpszAddress ? r->lpszAddress : "";
    if (strncmp(address, "SMTP:", 5) == 0) address += 5;
    fprintf(f, "%s: %s <%s>\n", kinds[r->ulRecipClass < 4 ? r->ulRecipClass : 1], r->lpszName ? r->lpszName : "", address);
  }
  fprintf(f, "Subject: %s\n\n%s", message->lpszSubject ? message->lpszSubject : "", message->lpszNoteText ? message->lpszNoteText : "");
  return fclose(f) == 0 ? SUCCESS_SUCCESS : MAPI_E_FAILURE;
}
