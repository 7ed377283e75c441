/*
 * Stand-in for the Windows shell's SHChangeNotify in Shell32.dll, which
 * FileAssociation.RefreshIcons calls so that the shell redraws its icons.
 * Mono loads it for "Shell32.dll" as libShell32.so from LD_LIBRARY_PATH.
 * There is no such shell here: it only accepts the call.
 */
void SHChangeNotify(int eventId, int flags, void *item1, void *item2)
{
    (void)eventId;
    (void)flags;
    (void)item1;
    (void)item2;
}
