/*
 * Holds three static string-to-int dictionaries, shared across the assembly through internal
 * access.
 */
using System.Collections.Generic;

class LookupTables
{
    internal static Dictionary<string, int> NameIndexes;

    internal static Dictionary<string, int> NameCodes;

    internal static Dictionary<string, int> NameLengths;
}
