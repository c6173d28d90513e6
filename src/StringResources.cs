using System.Globalization;

/// <summary>
/// Stand-in for the hidden string table, which is not part of these sources. Each id is returned
/// as its own decimal text, so equal ids give equal strings and different ids give different ones.
/// </summary>
internal static class StringResources
{
    public static string Lookup(int id)
    {
        return id.ToString(CultureInfo.InvariantCulture);
    }
}
