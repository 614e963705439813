/// <summary>
/// Hashes a string by folding characters into an unsigned value with XOR then multiply; null gives
/// zero.
/// </summary>
internal sealed class StringHasher
{
    internal static uint ComputeHash(string b)
    {
        uint c = 0;
        if (b != null)
        {
            c = (uint)NumberLookup.bxr(334);
            // Which characters are visited depends on the start index and stride returned by
            // NumberLookup.
            for (int e = NumberLookup.bxr(0); e < b.Length; e += NumberLookup.bxr(2))
            {
                c = (b[e] ^ c) * (uint)NumberLookup.bxr(335);
            }
        }

        return c;
    }

}
