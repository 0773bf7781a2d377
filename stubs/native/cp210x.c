/* Stand-in for the CP210x.dll USB bridge driver, which Mono cannot load and which needs the
   device. The attached devices are the lines of the file that CP210X_DEVICES names, each
   "description<TAB>serial number"; no file means no device. Status values as the program's
   module declares them. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

enum { SUCCESS = 0, INVALID_HANDLE = 1, INVALID_PARAMETER = 2, DEVICE_NOT_FOUND = 0xFF };
enum { RETURN_SERIAL_NUMBER = 0, RETURN_DESCRIPTION = 1, MAX_DEVICE_STRLEN = 256 };

/* Reads device number n from the list: returns 1 and fills description and serial when it exists,
   or 0; with n < 0 it returns the number of devices. */
static int device(int n, char *description, char *serial)
{
    const char *list = getenv("CP210X_DEVICES");
    FILE *f = list ? fopen(list, "r") : NULL;
    char line[2 * MAX_DEVICE_STRLEN];
    int count = 0, found = 0;
    if (!f) return 0;
    while (fgets(line, sizeof line, f)) {
        char *tab = strchr(line, '\t');
        line[strcspn(line, "\r\n")] = 0;
        if (!line[0]) continue;
        if (count++ != n) continue;
        if (tab) *tab++ = 0;
        snprintf(description, MAX_DEVICE_STRLEN, "%s", line);
        snprintf(serial, MAX_DEVICE_STRLEN, "%s", tab ? tab : "");
        found = 1;
    }
    fclose(f);
    return n < 0 ? count : found;
}

int CP210x_GetNumDevices(int *number)
{
    *number = device(-1, NULL, NULL);
    return SUCCESS;
}

int CP210x_GetProductString(int number, char *text, int options)
{
    char description[MAX_DEVICE_STRLEN], serial[MAX_DEVICE_STRLEN];
    if (!device(number, description, serial)) return DEVICE_NOT_FOUND;
    if (options == RETURN_DESCRIPTION) strcpy(text, description);
    else if (options == RETURN_SERIAL_NUMBER) strcpy(text, serial);
    else return INVALID_PARAMETER;
    return SUCCESS;
}

/* A handle is the device number plus one, so 0 is never a valid handle. */
int CP210x_Open(int number, int *handle)
{
    char description[MAX_DEVICE_STRLEN], serial[MAX_DEVICE_STRLEN];
    if (!device(number, description, serial)) return DEVICE_NOT_FOUND;
    *handle = number + 1;
    return SUCCESS;
}

int CP210x_Close(int handle)
{
    char description[MAX_DEVICE_STRLEN], serial[MAX_DEVICE_STRLEN];
    return device(handle - 1, description, serial) ? SUCCESS : INVALID_HANDLE;
}

int CP210x_GetDeviceSerialNumber(int handle, char *text, unsigned char *length, int ascii)
{
    char description[MAX_DEVICE_STRLEN], serial[MAX_DEVICE_STRLEN];
    if (!device(handle - 1, description, serial)) return INVALID_HANDLE;
    strcpy(text, serial);
    *length = (unsigned char)strlen(serial);
    return SUCCESS;
}
