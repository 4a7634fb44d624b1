/* Stand-in for MSMQ's mqrt.dll on this host (see MessageQueue.cs): the three calls
   TransactionalMessageQueueHelper makes to move a message to the poison subqueue, on the
   stand-in's folders. A format name "DIRECT=OS:m\private$\q[;poison]" is the folder
   [spool]/q[/poison]; the spool is MSMQ_SPOOL, default $TMPDIR/msmq (as Mono's Path.GetTempPath). */
#include <errno.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>

#define MQ_ERROR_QUEUE_NOT_FOUND ((int)0xC00E0003)
#define MQ_ERROR_MESSAGE_NOT_FOUND ((int)0xC00E0088)

int MQOpenQueue(const uint16_t *formatName, int access, int shareMode, char **handle)
{
    char name[1024], *folder = malloc(4096);
    size_t n = 0;
    const char *spool = getenv("MSMQ_SPOOL"), *tmp = getenv("TMPDIR");
    for (; formatName[n] && n < sizeof name - 1; n++) name[n] = (char)formatName[n];
    name[n] = 0;
    char *sub = strchr(name, ';');
    if (sub) *sub++ = 0;
    char *queue = strrchr(name, '\\') ? strrchr(name, '\\') + 1 : name;
    if (spool && *spool) snprintf(folder, 4096, "%s/%s", spool, queue);
    else snprintf(folder, 4096, "%s/msmq/%s", tmp && *tmp ? tmp : "/tmp", queue);
    if (sub) { mkdir(folder, 0777); strncat(folder, "/", 4095 - strlen(folder)); strncat(folder, sub, 4095 - strlen(folder)); mkdir(folder, 0777); }
    struct stat st;
    if (stat(folder, &st) != 0) { free(folder); *handle = 0; return MQ_ERROR_QUEUE_NOT_FOUND; }
    *handle = folder;
    return 0;
}

int MQCloseQueue(char *handle)
{
    free(handle);
    return 0;
}

int MQMoveMessage(const char *source, const char *destination, int64_t lookupId, void *transaction)
{
    char from[4200], to[4200];
    snprintf(from, sizeof from, "%s/%019lld.msg", source, (long long)lookupId);
    snprintf(to, sizeof to, "%s/%019lld.msg", destination, (long long)lookupId);
    return rename(from, to) == 0 ? 0 : MQ_ERROR_MESSAGE_NOT_FOUND;
}
