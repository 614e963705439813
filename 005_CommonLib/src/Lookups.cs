// Placeholders for the hidden lookup classes the code reads its constants and strings through
// (see README, "Hidden lookups"): each returns its key, converted to the type its
// callers need. They decode nothing; jobs that need the real values do not give their right
// result with them.
internal static class bz
{
    internal static int asi(int key) { return key; }
    internal static float ask(int key) { return key; }
    internal static double asl(int key) { return key; }
}

internal static class bv
{
    internal static string ase(int key) { return key.ToString(); }
}

internal static class BitLayout
{
    internal static int asi(int key) { return key; }
}
