/*
 * Joins string lists into separator-delimited text and splits text back into lists.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace EDGE.CustomForms.Helpers
{
  public static class ExtensionMethods
  {
    public static string ToCSVString(this List<string> strings)
    {
      return strings.ToSVString(",");
    }

    /// <summary>
    /// A null list gives an empty string. A separator is added only once text exists, so leading
    /// empty items vanish: ["", "a"] gives "a", while ["a", "", "b"] gives "a,,b".
    /// </summary>
    public static string ToSVString(this List<string> strings, string seperator)
    {
      var sb = new StringBuilder();

      if (strings != null)
      {
        foreach (var item in strings)
        {
          if (sb.Length > 0)
          {
            sb.Append(seperator);
          }
          sb.Append(item);
        }
      }

      return sb.ToString();
    }

    public static List<string> CreatCSVList(this string str)
    {
      // Empty entries are kept: "a,,b" gives three items, and an empty string gives one empty
      // item.
      return new List<string>(str.Split(new char[] { ',' }));
    }

    public static List<string> CreatSVList(this string str, char seperator, StringSplitOptions stringSplitOptions = StringSplitOptions.None)
    {
      return new List<string>(str.Split(new char[] { seperator }, stringSplitOptions));
    }
  }
}
