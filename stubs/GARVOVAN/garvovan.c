/* Stand-in for GARVOVAN.exe, the practice program that 013 MedicsBrowserReports starts with a silent-login
   argument. It is a native program so that, under Mono, 013 sees it under its own name and file (a Mono
   program shows as "mono") and can count the modules running and end the ones it started. It appends the
   arguments it was started with, as one line (an argument holding a space in double quotes), to
   GARVOVAN.args.txt beside itself, then keeps running until it is ended, ten minutes at most. */
#include <limits.h>
#include <stdio.h>
#include <string.h>
#include <unistd.h>

int main(int argc, char **argv)
{
    char path[PATH_MAX];
    ssize_t length = readlink("/proc/self/exe", path, sizeof path - 32);
    if (length < 0)
        return 1;
    path[length] = '\0';
    strcpy(strrchr(path, '/') + 1, "GARVOVAN.args.txt");
    FILE *record = fopen(path, "a");
    if (record == NULL)
        return 1;
    for (int i = 1; i < argc; i++)
        fprintf(record, strchr(argv[i], ' ') ? "%s\"%s\"" : "%s%s", i > 1 ? " " : "", argv[i]);
    fputc('\n', record);
    fclose(record);
    sleep(600);
    return 0;
}
