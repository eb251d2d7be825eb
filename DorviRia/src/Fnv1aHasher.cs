/// <summary>
/// Computes a 32-bit FNV-1a hash of a string's UTF-16 characters, returning zero for null.
/// </summary>
sealed class Fnv1aHasher
{
    internal static uint ComputeStringHash(string s)
    {
        uint result = 0u;
        if (s != null)
        {
            result = 2166136261u;
            int index = 0;
            while (index < s.Length)
            {
                // XOR the character into the hash first, then multiply by the FNV prime.
                result = (s[index] ^ result) * 16777619u;
                index = index + 1;
            }
        }

        return result;
    }
}
