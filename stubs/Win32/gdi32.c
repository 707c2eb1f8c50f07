/*
 * Stand-in for the gdi32.dll entry points of the OpenGL renderer's window setup, built as
 * libgdi32.so (Mono finds it for "gdi32.dll"). There are no Windows device contexts or pixel
 * formats here (GetDC gives none): ChoosePixelFormat finds no format (0), SetPixelFormat and
 * SwapBuffers fail (0), so the renderer gives the window up as it does where no format fits.
 */
int ChoosePixelFormat(void *hdc, const void *ppfd)
{
    (void)hdc;
    (void)ppfd;
    return 0;
}

int SetPixelFormat(void *hdc, int iPixelFormat, const void *ppfd)
{
    (void)hdc;
    (void)iPixelFormat;
    (void)ppfd;
    return 0;
}

int SwapBuffers(void *hdc)
{
    (void)hdc;
    return 0;
}
