// Hidden lookups of FormConfigStructArray (strings al, numbers ao). Placeholders: each returns its
// key (as decimal text, or converted to the number type its callers need); no table is decoded.
internal static class al
{
    internal static string aaj(int key) => key.ToString(System.Globalization.CultureInfo.InvariantCulture);
}

internal static class ao
{
    internal static int aan(int key) => key;
    internal static float aap(int key) => key;
    internal static double aaq(int key) => key;
}
