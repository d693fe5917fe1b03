/*
 * Ordinal substring helpers that cut an expression around delimiters or strip wrapping characters;
 * PathLibrary.GetParentDirectory uses one of them. Each returns an empty string rather than null
 * when nothing matches, and the ReturnExpressionIfDelimiterNotFound flag decides whether a missing
 * delimiter yields the whole expression instead. Comparisons are ordinal, optionally
 * case-insensitive through IgnoreCase, so results do not depend on the current culture.
 */
using System;
using System.Globalization;
namespace OperatingSystemDependencies.Libraries
{
    /// <summary>
    /// Named flag passed to the lookup methods instead of a bare bool; Yes selects
    /// OrdinalIgnoreCase.
    /// </summary>
    internal enum IgnoreCase
    {
        No = 0,
        Yes = 1,
    }//End of enum IgnoreCase

    /// <summary>
    /// Chooses between an empty string and the whole expression when the delimiter is not found.
    /// </summary>
    internal enum ReturnExpressionIfDelimiterNotFound
    {
        No = 0,
        Yes = 1,
    }//End of enum ReturnExpressionIfDelimiterNotFound

    internal static class StringLibrary
    {
        #region Specifying sub-string
        //-----------------------------------------------------------------------------------------
        //Specifying sub-string
        //-----------------------------------------------------------------------------------------
        internal static string GetStringBetweenDelimiters(string expression, string delimiter1, string delimiter2)
        {
            //Example:
            //string expression = "prefix version 2.3 created 1970, updated 2020 by someone";
            //string result = "2.3";
            string stringBetweenDelimiters = "";
            if (!string.IsNullOrEmpty(expression))
            {
                int startPositionDelimiter1 = expression.IndexOf(delimiter1, StringComparison.Ordinal);
                if (startPositionDelimiter1 >= 0)
                {
                    // The second search starts after delimiter1, so the two delimiters cannot
                    // overlap: for "a[bc]d" with "[" and "]", delimiter1 is at 1, the search
                    // starts at 2 and finds "]" at 4.
                    int startPositionDelimiter2 = expression.IndexOf(delimiter2, startPositionDelimiter1 + delimiter1.Length,
                        StringComparison.Ordinal);
                    if (startPositionDelimiter2 >= 0)
                    {
                        // In that example the length is 4 - 2 = 2, giving "bc"; adjacent
                        // delimiters give 0, and the result stays empty.
                        int stringLength = startPositionDelimiter2 - (startPositionDelimiter1 + delimiter1.Length);
                        if (stringLength > 0)
                        {
                            stringBetweenDelimiters = expression.Substring(startPositionDelimiter1 + delimiter1.Length, stringLength);
                        }
                    }
                }
            }
            return stringBetweenDelimiters;
        }

        /// <summary>
        /// Trims the value, then repeatedly strips one character1 at the start and one character2
        /// at the end, trimming again each round. For " (( x )) " with '(' and ')', this gives "((
        /// x ))", then "( x )", then "x". A null value returns an empty string.
        /// </summary>
        internal static string RemoveMatchingCharactersAroundString(string value, char character1, char character2)
        {
            string modifiedValue = "";
            if (value != null)
            {
                modifiedValue = value.Trim();
                //Remove remaining matching symbols leading and trailing the text
                while (modifiedValue.Length >= 2 &&
                       modifiedValue.StartsWith(character1.ToString(CultureInfo.InvariantCulture), StringComparison.Ordinal) &&
                       modifiedValue.EndsWith(character2.ToString(CultureInfo.InvariantCulture), StringComparison.Ordinal))
                {
                    // A single-character value such as "\"" with equal characters is left as it is,
                    // since it cannot hold both a leading and a trailing wrapper.
                    modifiedValue = modifiedValue.Substring(1, modifiedValue.Length - 2);
                    modifiedValue = modifiedValue.Trim();
                    // Stops as soon as everything has been stripped, as for "()".
                    if (string.IsNullOrEmpty(modifiedValue))
                    {
                        break;
                    }
                }
            }
            return modifiedValue;
        }
        //-----------------------------------------------------------------------------------------
        //Last occurrence of string
        //-----------------------------------------------------------------------------------------
        internal static string GetStringBeforeLastOccurrenceOfString(string expression, string delimiter,
                           ReturnExpressionIfDelimiterNotFound returnExpressionIfDelimiterNotFound,
                           IgnoreCase ignoreCase = IgnoreCase.No)
        {
            // Finds the last delimiter and returns what precedes it: "C:\a\b" with a backslash
            // gives "C:\a". The test is > 0, so a delimiter found only at index 0 is handled like
            // a missing one and yields an empty string or the whole expression, depending on the
            // flag. A null or empty delimiter also returns an empty string.
            string stringBeforeStringDelimiter = "";
            if (!string.IsNullOrEmpty(expression) && !string.IsNullOrEmpty(delimiter))
            {
                StringComparison stringComparison = GetStringComparison(ignoreCase);
                int startDelimiterPosition = expression.LastIndexOf(delimiter, stringComparison);
                if (startDelimiterPosition > 0)
                {
                    stringBeforeStringDelimiter = expression.Substring(0, startDelimiterPosition);
                }
                else if (returnExpressionIfDelimiterNotFound == ReturnExpressionIfDelimiterNotFound.Yes)
                {
                    stringBeforeStringDelimiter = expression;
                }
            }
            return stringBeforeStringDelimiter;
        }

        internal static string GetStringAfterLastOccurrenceOfString(string expression, string delimiter,
                           ReturnExpressionIfDelimiterNotFound returnExpressionIfDelimiterNotFound,
                           IgnoreCase ignoreCase = IgnoreCase.No)
        {
            // Returns the text after the last delimiter, so "a.b.c" with "." gives "c". Unlike the
            // Before variant, a match at index 0 counts here.
            string stringAfterStringDelimiter = "";
            StringComparison stringComparison = GetStringComparison(ignoreCase);
            if (!string.IsNullOrEmpty(expression))
            {
                int startDelimiterPosition = expression.LastIndexOf(delimiter, stringComparison);
                if (startDelimiterPosition >= 0)
                {
                    stringAfterStringDelimiter = expression.Substring(startDelimiterPosition + delimiter.Length);
                }
                else if (returnExpressionIfDelimiterNotFound == ReturnExpressionIfDelimiterNotFound.Yes)
                {
                    stringAfterStringDelimiter = expression;
                }
            }
            return stringAfterStringDelimiter;
        }
        //-----------------------------------------------------------------------------------------
        //First Occurrence
        //-----------------------------------------------------------------------------------------
        internal static string GetStringBeforeFirstOccurrenceOfString(string expression, string delimiter,
                           ReturnExpressionIfDelimiterNotFound returnExpressionIfDelimiterNotFound,
                           IgnoreCase ignoreCase = IgnoreCase.No)
        {
            // Returns the text before the first delimiter: "key=value=x" with "=" gives "key". As
            // in the last-occurrence variant, a match at index 0 is treated as not found.
            string stringBeforeStringDelimiter = "";
            StringComparison stringComparison = GetStringComparison(ignoreCase);
            if (!string.IsNullOrEmpty(expression))
            {
                int startPosition = expression.IndexOf(delimiter, stringComparison);
                if (startPosition > 0)
                {
                    stringBeforeStringDelimiter = expression.Substring(0, startPosition);
                }
                else if (returnExpressionIfDelimiterNotFound == ReturnExpressionIfDelimiterNotFound.Yes)
                {
                    stringBeforeStringDelimiter = expression;
                }
            }
            return stringBeforeStringDelimiter;
        }

        internal static string GetStringAfterFirstOccurrenceOfString(string expression, string delimiter,
                           ReturnExpressionIfDelimiterNotFound returnExpressionIfDelimiterNotFound,
                           IgnoreCase ignoreCase = IgnoreCase.No)
        {
            // Returns the text after the first delimiter: "key=value=x" with "=" gives "value=x",
            // because the match position 3 plus the delimiter length 1 starts the substring at 4.
            string stringAfterStringDelimiter = "";
            StringComparison stringComparison = GetStringComparison(ignoreCase);
            if (!string.IsNullOrEmpty(expression))
            {
                int startPosition = expression.IndexOf(delimiter, stringComparison);
                if (startPosition >= 0)
                {
                    stringAfterStringDelimiter = expression.Substring(startPosition + delimiter.Length);
                }
                else if (returnExpressionIfDelimiterNotFound == ReturnExpressionIfDelimiterNotFound.Yes)
                {
                    stringAfterStringDelimiter = expression;
                }
            }
            return stringAfterStringDelimiter;
        }
        #endregion
        #region Auxiliary methods
        /// <summary>
        /// Maps IgnoreCase to an ordinal comparison; either way, matching ignores culture rules.
        /// </summary>
        private static StringComparison GetStringComparison(IgnoreCase ignoreCase)
        {
            //StringComparison.OrdinalIgnoreCase = Case insensitive
            return ignoreCase == IgnoreCase.Yes ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal;
        }
        #endregion
    }//End of static class StringLibrary
}//End of namespace OperatingSystemDependencies.Libraries
