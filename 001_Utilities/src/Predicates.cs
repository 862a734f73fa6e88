using System;
using System.Collections.Generic;

namespace Utilities
{
    /// <summary>
    /// Tests on the trees that Json.NET makes: ExpandoObject for objects, List(Of Object) for
    /// arrays, and strings, numbers, booleans, dates or null for values.
    /// </summary>
    public static class IsEmpty_
    {
        public static bool IsEmpty(object o)
        {
            return o == null || o is DBNull || (o is string s && s.Length == 0);
        }
    }

    public static class IsList_
    {
        public static bool IsList(object o)
        {
            return o is List<object>;
        }
    }

    public static class IsSimple_
    {
        public static bool IsSimple(object o)
        {
            return o == null || o is string || o is ValueType;
        }
    }
}
