/* Stand-in for shell32's ExtractIconA, built as libshell32.so where the OS is not Windows, for
   FrmShowError.InitDialog. The icon file it names (user32.dll in the Windows system folder) does
   not exist here, so it answers 0: no icon, and the dialog opens without one. */
int ExtractIconA(int instance, const char *fileName, int iconIndex)
{
    return 0;
}
