/* Stand-in for the Windows command interpreter: "cmd /C command" runs the command with /bin/sh,
 * which passes its output and errors on. */
#include <stdio.h>
#include <string.h>
#include <strings.h>
#include <unistd.h>

int main(int argc, char **argv) {
    char command[8192] = "";
    int i = 1;
    if (i < argc && (strcasecmp(argv[i], "/C") == 0 || strcasecmp(argv[i], "/K") == 0)) i++;
    for (; i < argc; i++) {
        if (strlen(command) + strlen(argv[i]) + 2 >= sizeof command) break;
        if (*command) strcat(command, " ");
        strcat(command, argv[i]);
    }
    if (!*command) return 0;
    execl("/bin/sh", "sh", "-c", command, (char *)NULL);
    perror("cmd");
    return 1;
}
