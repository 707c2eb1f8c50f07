/*
 * Stand-in for the msvcrt.dll entry point _controlfp that the evrilix.ListLabel14 wrapper calls to
 * save and restore the floating-point control word around loading the engine's libraries, built
 * as libmsvcrt.so. Mono maps "msvcrt.dll" to the C library, which has no _controlfp, so the
 * wrapper's evrilix.ListLabel14.dll.config points this one entry here. The control word is kept
 * here: the bits in mask are replaced by those of newValue and the resulting word is returned.
 */
static unsigned int controlword = 0x0009001F;

unsigned int _controlfp(unsigned int newValue, unsigned int mask)
{
    controlword = (controlword & ~mask) | (newValue & mask);
    return controlword;
}
