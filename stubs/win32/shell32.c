/*
 * Stand-in for shell32.dll's SHChangeNotify, which does not exist outside Windows. There is no
 * shell here to tell of changed file associations, so it returns.
 */
void SHChangeNotify(int eventId, int flags, const void *item1, const void *item2)
{
    (void)eventId; (void)flags; (void)item1; (void)item2;
}
