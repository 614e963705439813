/// <summary>
/// Placeholder of the program's hidden string table: every id stands for itself, as decimal text.
/// Get and bxn are the two names the files use for the same lookup.
/// </summary>
internal static class StringLookup
{
    internal static string Get(int id) { return id.ToString(); }

    internal static string bxn(int id) { return Get(id); }
}

/// <summary>
/// Placeholder of the program's hidden number table: every id stands for itself, converted to the
/// type the caller reads. GetInt/bxr/Get and GetFloat/bxt are the two naming layers of one lookup.
/// </summary>
internal static class NumberLookup
{
    internal static int GetInt(int id) { return id; }

    internal static int bxr(int id) { return GetInt(id); }

    internal static int Get(int id) { return GetInt(id); }

    internal static float GetFloat(int id) { return id; }

    internal static float bxt(int id) { return GetFloat(id); }

    internal static double GetDouble(int id) { return id; }
}
