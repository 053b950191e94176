/*
 * Stand-in for the one Windows user32.dll function the manage palettes (009, 011) and the Library
 * Explorer (036) call, which Mono can't reach: SetFocus, asked to give the keyboard focus to the
 * host's main window before a palette queues its insert command. The stand-in host has no window to
 * focus, so it does nothing and answers the handle it was given. Not Microsoft's code.
 */
void *SetFocus(void *hwnd)
{
    return hwnd;
}
