/*
 * Stand-in for the NVIDIA driver API library (nvapi64.dll) of a machine without an NVIDIA
 * driver. Its one export, nvapi_QueryInterface, hands out the functions of the API by their
 * interface id: NvAPI_Initialize answers NVAPI_LIBRARY_NOT_FOUND (the driver's API library is
 * not there), every other id is not found (NULL), as the API is unusable until initialised.
 */
#include <stddef.h>

#define NVAPI_LIBRARY_NOT_FOUND (-2)
#define NVAPI_ID_INITIALIZE 0x0150E828u

typedef int (*nvapi_function)(void);

static int nvapi_initialize(void)
{
    return NVAPI_LIBRARY_NOT_FOUND;
}

void *nvapi_QueryInterface(unsigned int id)
{
    if (id == NVAPI_ID_INITIALIZE)
    {
        return (void *)(nvapi_function)nvapi_initialize;
    }
    return NULL;
}
