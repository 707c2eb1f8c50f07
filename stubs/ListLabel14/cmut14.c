/*
 * Stand-in for cmut14.dll, the utility library of List & Label 14, built as libcmut14.so for the
 * evrilix.ListLabel14 wrapper. The wrapper imports only PasDebug (ANSI text), which writes a
 * debug line; here it goes to standard error.
 */
#include <stdio.h>

void PasDebug(const char *output)
{
    fprintf(stderr, "%s\n", output ? output : "");
}
