using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace RenlaLix
{
#if RENLALIX_OWN_IDATAPROVIDER // IDataProvider comes from the RenlaLix assembly (018)
    // Guid is NOT case sensitive
    [Guid("58451B0E-10A7-44E4-B91A-A06E42A95575"), ComImport]
    public interface IDataProvider
    {
        string GetDataKey(IList<string> keys);
        int GetDataFromFile(IList<string> keys, IDictionary<string, object> values, string fileName);
        string GetDataUrl(IList<string> keys);
    }
#endif

    public class YahooFinanceHistoricalCSV : IDataProvider
    {
        private static DateTime _DataLastDate;
        private static DateTime _DataFirstDate;
        private static Dictionary<string, DateTime> FirstDates;

        static YahooFinanceHistoricalCSV()
        {
            // The range starts as roughly the last week of trading days, measured from the load
            // time of the class. Calls to GetDataKey widen it.
            DataLastDate = GetLastTradeDate(DateAndTime.Now.AddDays(-1.0d));
            DataFirstDate = GetLastTradeDate(DateAndTime.Now.AddDays(-7.0d));
            FirstDates = new Dictionary<string, DateTime>(StringComparer.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Weekends are stepped over, but holidays are not. Saturday falls to the default case and
        /// gives Friday.
        /// </summary>
        internal static DateTime GetLastTradeDate(DateTime dt)
        {
            // DayOfWeek: Sunday = 0, Monday = 1, ...
            switch (dt.DayOfWeek)
            {
                case DayOfWeek.Monday:
                    return dt.AddDays(-3.0d); // Weekend
                case DayOfWeek.Sunday:
                    return dt.AddDays(-2.0d); // Weekend
                default:
                    return dt.AddDays(-1.0d);
            }
        }

        private static DateTime DataLastDate
        {
            get { return _DataLastDate; }
            set { _DataLastDate = value; }
        }

        private static DateTime DataFirstDate
        {
            get { return _DataFirstDate; }
            set { _DataFirstDate = value; }
        }

        internal static DateTime GetTradeDate(IList<string> keys)
        {
            // How many trading days covered by the live/historical data RTD?
            double days;
            DateTime DataDate = default(DateTime);
            {
                days = 0.0d;
                // Keys[1] is treated as absent when it is missing, empty or "0". Otherwise it is
                // tried in order as a yyyy-MM-dd date, then a day count below 10000, then a serial
                // date.
                if (keys.Count != 1 && !(string.IsNullOrEmpty(keys[1]) || Operators.CompareString(keys[1], "0", false) == 0))
                {
                    if (!DateTime.TryParseExact(keys[1], "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.NoCurrentDateDefault, out DataDate))
                    {
                        if (double.TryParse(keys[1], NumberStyles.Float, CultureInfo.InvariantCulture, out days))
                        {
                            if (days < 10000.0d)
                            {
                                // Trading days become calendar days at 5 to 7. For example 20
                                // trading days gives 28 calendar days, which is under a year, so a
                                // full year back is fetched anyway.
                                days = days / 5.0d * 7.0d; // Convert number of calendar dates
                                if (days <= 365.0d)
                                {
                                    // Both steps leave a net of exactly 365 days back.
                                    DataDate = DateAndTime.Now.AddDays(-365.0d - 1.0d).AddDays(1.0d);
                                }
                                else if (days < 2.0d * 365.0d)
                                {
                                    DataDate = DateAndTime.Now.AddDays(-2.0d * 365.0d - 1.0d);
                                }
                                else
                                {
                                    DataDate = DateAndTime.Now.AddDays(-days - 1.0d);
                                }
                            }
                            else // Original RTD numerical date
                            {
                                // Numbers of 10000 or more are read as OLE Automation dates. The
                                // key is rewritten in place to yyyy-MM-dd, so later string
                                // comparisons and line searches see the text form.
                                DataDate = DateTime.FromOADate(days);
                                keys[1] = DataDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture);
                            }
                        }
                        else // Invalid date string; default to most recent day
                        {
                            // Unparsable text is also written back into keys, so the caller's key
                            // list changes.
                            DataDate = GetLastTradeDate(DateAndTime.Now.AddDays(-1.0d));
                            keys[1] = DataDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture);
                        }
                    }
                }
                else // No date: default to most recent full day
                {
                    DataDate = GetLastTradeDate(DateAndTime.Now);
                }
            }
            return DataDate;
        }

        public string GetDataKey(IList<string> keys)
        {
            if (keys == null || keys.Count == 0 || string.IsNullOrEmpty(keys[0]))
                return null;

            // Check for trading day function; use generic/global key
            if (keys.Count > 1 && string.Equals(keys[1], "TradingDay"))
                return keys[0] + "-TradingDays.csv";

            DateTime DataDate = GetTradeDate(keys);

            // Fetch earliest date required for the whole worksheet/app
            if (DateTime.Compare(DataLastDate, DataDate) < 0 && keys.Count > 1)
                DataLastDate = DataDate;
            // Five extra calendar days before the wanted date keep a trading day on or before it
            // in range when it falls after a weekend or holiday.
            if (DateTime.Compare(DataFirstDate, DataDate.AddDays(-5.0d)) > 0) // Give wiggle room for weekends etc..
                DataFirstDate = DataDate.AddDays(-5.0d);

            // File name will be fixed regardless of date wanted.
            return keys[0] + ".csv";
        }

        public string GetDataUrl(IList<string> keys)
        {
            if (keys == null || keys.Count == 0 || string.IsNullOrEmpty(keys[0]))
                return null;

            // Check for trading day function; use generic/global file and URL
            if (keys.Count > 1 && string.Equals(keys[1], "TradingDay"))
                return "http://ichart.finance.yahoo.com/table.csv?s=" + keys[0] + "&ignore=.csv";

            // Start and end of the request range come from the shared static dates, so one URL
            // covers every date any cell asked for through GetDataKey. The month fields are zero
            // based: a last date in March is sent as d=2.
            string DataUrl = "http://ichart.finance.yahoo.com/table.csv?s=" + keys[0] + "&d=" + (DataLastDate.Month - 1).ToString("D", CultureInfo.InvariantCulture) + "&e=" + DataLastDate.Day.ToString("D", CultureInfo.InvariantCulture) + "&f=" + DataLastDate.Year.ToString("D", CultureInfo.InvariantCulture) + "&g=" + "d" + "&a=" + (DataFirstDate.Month - 1).ToString("D", CultureInfo.InvariantCulture) + "&b=" + DataFirstDate.Day.ToString("D", CultureInfo.InvariantCulture) + "&c=" + DataFirstDate.Year.ToString("D", CultureInfo.InvariantCulture) + "&ignore=.csv";

            // Store first date for each symbol for missing date analysis
            FirstDates[keys[0]] = DataFirstDate;

            return DataUrl;
        }

        public int GetDataFromFile(IList<string> keys, IDictionary<string, object> values, string fileName)
        {
            // The dictionary is pre-loaded with the keys unless there are problems in which
            // case we can return values to inform of the problem, or -1 on major errors.

            if (keys == null || keys.Count == 0 || string.IsNullOrEmpty(keys[0]))
            {
                // Major error, we have nothing to work with.
                return -1;
            }
            if (values == null)
            {
                return -1;
            }
            if (string.IsNullOrEmpty(fileName))
            {
                // Cell empty, should have returned error from GetDataUrl
                return -1;
            }
            string DateString;
            string[] fields;
            string dateLine;
            string previousLine;
            string FirstDateString;
            string LastDateString;
            try
            {
                string csvtext = File.ReadAllText(fileName);

                // If CSV file doesn't exist probably because of an error with the Yahoo URL, possibly an invalid symbol but hopefully that has already been checked earlier
                // FileNotFoundException is derived from IOException
                if (keys.Count > 1 && string.Equals(keys[1], "TradingDay", StringComparison.OrdinalIgnoreCase))   // TradingDay function
                {
                    return GetTradingDates(csvtext, values);
                }
                else if (keys.Count == 2 && Operators.CompareString(keys[1], "0", false) > 0 && keys[1].Length < 5) // Trade Stats function
                {
                    return GetAggregates(csvtext, keys, values);
                }
                else if (keys.Count == 1 || string.IsNullOrEmpty(keys[1]) || Operators.CompareString(keys[1], "0", false) == 0) // No date specified, so use latest
                {
                    DateString = GetLastDateFromCSV(csvtext);
                    if (string.IsNullOrEmpty(DateString))
                    {
                        return -1; // Treat this as major file error as error -10 would repeat endlessly trying to get the latest date
                    }
                }
                else // Specific date required
                {
                    DateString = keys[1];
                }

                dateLine = null;
                previousLine = null;
                GetDataLines(csvtext, DateString, ref dateLine, ref previousLine);

                if (string.IsNullOrEmpty(dateLine))
                {
                    // Date not in file: check whether it lies before, within or after the data range
                    FirstDateString = GetFirstDateFromCSV(csvtext);
                    LastDateString = GetLastDateFromCSV(csvtext);
                    if (string.IsNullOrEmpty(FirstDateString))
                        return -1;
                    // The date strings are yyyy-MM-dd, so ordinal comparison orders them by date.
                    if (Operators.CompareString(keys[1], FirstDateString, false) < 0)
                    {
                        DateTime FirstDate;
                        // A date after the recorded start of the request but before the file's
                        // first row is a non-trading day. Only the date is returned.
                        if (FirstDates.TryGetValue(keys[0], out FirstDate) && Operators.CompareString(keys[1], FirstDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), false) > 0)
                        {
                            values["Date"] = GetDateTime(keys[1]);
                            return 0;
                        }
                        // -10 means the date lies before the file, so the file must be fetched
                        // again with a wider range.
                        return -10;
                    }
                    // A date inside the file's range with no row is a non-trading day, so the
                    // values are flagged as static.
                    if (Operators.CompareString(keys[1], LastDateString, false) <= 0)
                    {
                        values["rtd_StaticValues"] = 1;
                        return 0;
                    }
                    // A date after the shared requested end counts as static too. A date after the
                    // file but within the request returns -10.
                    if (Operators.CompareString(keys[1], DataLastDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), false) > 0)
                    {
                        values["rtd_StaticValues"] = 1;
                        return 0;
                    }
                    return -10;
                }

                fields = dateLine.Split(',');
                // Rows need seven fields: Date, Open, High, Low, Close, Volume and Adj Close.
                if (fields.Length < 7)
                    return -1;
                values["Date"] = GetDateTime(fields[0]);
                values["Open"] = GetDouble(fields[1]);
                values["High"] = GetDouble(fields[2]);
                values["Low"] = GetDouble(fields[3]);
                values["Close"] = GetDouble(fields[4]);
                values["Volume"] = GetDouble(fields[5]);
                values["AdjClose"] = GetDouble(fields[6]);

                // Rows are newest first, so previousLine is the previous trading day. The oldest row
                // has none, and only the current values are filled for it.
                if (string.IsNullOrEmpty(previousLine))
                    return 0;
                fields = previousLine.Split(',');
                if (fields.Length < 7)
                    return 0;
                values["PrevDate"] = GetDateTime(fields[0]);
                values["PrevOpen"] = GetDouble(fields[1]);
                values["PrevHigh"] = GetDouble(fields[2]);
                values["PrevLow"] = GetDouble(fields[3]);
                values["PrevClose"] = GetDouble(fields[4]);
                values["PrevVolume"] = GetDouble(fields[5]);
                values["PrevAdjClose"] = GetDouble(fields[6]);

                // Calculate the changes
                if (values["Close"] is double && values["PrevClose"] is double && Conversions.ToDouble(values["PrevClose"]) != 0.0d)
                {
                    values["Change"] = Conversions.ToDouble(values["Close"]) - Conversions.ToDouble(values["PrevClose"]);
                    values["ChangeInPercent"] = Conversions.ToDouble(values["Close"]) / Conversions.ToDouble(values["PrevClose"]) - 1.0d;
                }
                if (values["AdjClose"] is double && values["PrevAdjClose"] is double && Conversions.ToDouble(values["PrevAdjClose"]) != 0.0d)
                {
                    values["AdjChange"] = Conversions.ToDouble(values["AdjClose"]) - Conversions.ToDouble(values["PrevAdjClose"]);
                    values["AdjChangeInPercent"] = Conversions.ToDouble(values["AdjClose"]) / Conversions.ToDouble(values["PrevAdjClose"]) - 1.0d;
                }
                return 0;
            }
            catch (FileNotFoundException fnfex)
            {
                ProjectData.SetProjectError(fnfex);
                ProjectData.ClearProjectError();
                return -1;
            }
            catch (DirectoryNotFoundException dnfex)
            {
                ProjectData.SetProjectError(dnfex);
                ProjectData.ClearProjectError();
                return -1;
            }
            catch (IOException ioex)
            {
                ProjectData.SetProjectError(ioex);
                ProjectData.ClearProjectError();
                return -1;
            }
            catch (InvalidOperationException e)
            {
                ProjectData.SetProjectError(e);
                ProjectData.ClearProjectError();
                return -1;
            }
            catch (NotSupportedException notsupportex)
            {
                ProjectData.SetProjectError(notsupportex);
                ProjectData.ClearProjectError();
                return -1;
            }
        }

        // Loop through x lines of today and sum
        internal static int GetAggregates(string text, IList<string> keys, IDictionary<string, object> values)
        {
            int MaxDayCount = 0;
            if (!int.TryParse(keys[1], NumberStyles.Integer, CultureInfo.InvariantCulture, out MaxDayCount))
                return -1;

            DateTime oldestDate;
            int CRpos;
            // Text.Length - 11 stops the loop once fewer than a newline plus a 10-character date
            // remain.
            int TextLimit = text.Length - 11; // 11 = Date length plus 1 index shift
            CRpos = text.IndexOf('\n');

            // No need to go back first to the very first date because Yahoo return the data in last first order
            // Newest date first after the header
            int DayCount = 0;
            long AggregatedVolume = 0;
            int RowPos = CRpos;
            while ((CRpos >= 0) && (CRpos < TextLimit))
            {
                RowPos = CRpos;
                // A row whose volume fails to parse adds -1 to the total.
                AggregatedVolume += GetVolume(text, CRpos);
                DayCount += 1;
                // Rows are newest first, so counting stops after MaxDayCount of the most recent
                // days. RowPos points at the newline before the oldest counted row.
                if (DayCount == MaxDayCount)
                    break;
                CRpos = text.IndexOf('\n', CRpos + 1);
            }
            if (DayCount == 0)
                return -1;

            oldestDate = Conversions.ToDate(GetDateTime(text.Substring(RowPos + 1, 10)));

            values["Date"] = oldestDate;
            values["Day"] = DayCount;
            // Fewer rows than asked for means the file ran out before MaxDayCount rows were
            // counted.
            if (DayCount < MaxDayCount) // Check for first trading day probable OR actual "My first day" requested
            {
                DateTime FirstDate;
                if (FirstDates.TryGetValue(keys[0], out FirstDate) && DateTime.Compare(oldestDate, FirstDate) < 0)
                    return 0; // End of earlier trade request so no value/no worries
                return -10; // Something went wrong
            }
            // The average is taken only when all MaxDayCount days were found. For example, a total
            // of 3000 over 3 days gives 1000.
            values["AverageVolume"] = (double) AggregatedVolume / DayCount;
            return 0;
        }

        /// <summary>
        /// Start is the newline before a row. Five commas in, the volume field begins. It ends at
        /// the next comma, before Adj Close.
        /// </summary>
        internal static int GetVolume(string text, int start)
        {
            {
                // Jump to 6th field
                int volumeEnd;
                int nextcomma;
                nextcomma = start;
                int commacount = 0;
                while (commacount <= 4)
                {
                    nextcomma = text.IndexOf(',', nextcomma + 1);
                    commacount += 1;
                }
                // Error possibilities are if the CSV file is weird, including very old content? or unusual exchange where volume not reported (currency rate, maybe) or nonsense?
                volumeEnd = text.IndexOf(',', nextcomma + 1);
                // An empty volume field counts as 0.
                if (volumeEnd == nextcomma + 1) // Quick fix
                    return 0;
                int vol;
                if (!int.TryParse(text.Substring(nextcomma + 1, volumeEnd - nextcomma - 1), NumberStyles.Integer, CultureInfo.InvariantCulture, out vol))
                    return -1;
                return vol;
            }
        }

        internal static int GetTradingDates(string text, IDictionary<string, object> values)
        {
            // Header line first, then newest date first
            int CRpos;
            int TextLimit = text.Length - 11; //11 = Date length plus 1 index shift
            CRpos = text.IndexOf('\n');
            // No need to go back first to the very first date because Yahoo return the data in last first order
            int DayCount = 0;
            while ((CRpos >= 0) && (CRpos < TextLimit))
            {
                DayCount += 1;
                // Keys are "1", "2" and so on, newest first. A date that fails to parse is stored
                // as null.
                values[DayCount.ToString("D", CultureInfo.InvariantCulture)] = GetDateTime(text.Substring(CRpos + 1, 10));
                CRpos = text.IndexOf('\n', CRpos + 1);
            }
            // This tests values.Count, not DayCount, so entries already present also count.
            if (values.Count == 0)
                return -1;
            return 0;
        }

        /// <summary>
        /// This returns the date of the second-to-last newline's row, the oldest row when the file
        /// ends with a newline. Data needs a header line first.
        /// </summary>
        internal static string GetFirstDateFromCSV(string text)
        {
            int newlineIndex;
            int commaIndex;
            newlineIndex = text.LastIndexOf('\n');
            if (newlineIndex < 0)
                return null;
            newlineIndex = text.LastIndexOf('\n', newlineIndex - 1);
            if (newlineIndex < 0) // Yahoo CSV files must have two lines: headline and data
                return null;
            // The search for a comma starts two characters past the newline, which skips an empty
            // date.
            commaIndex = text.IndexOf(',', newlineIndex + 2);
            if (commaIndex < 0)
                return null;
            return text.Substring(newlineIndex + 1, commaIndex - newlineIndex - 1);
        }

        /// <summary>
        /// This returns the first field after the header, the newest date in the file.
        /// </summary>
        internal static string GetLastDateFromCSV(string text)
        {
            int newlineIndex;
            int commaIndex;
            newlineIndex = text.IndexOf('\n');
            if (newlineIndex < 0)
                return null;
            commaIndex = text.IndexOf(',', newlineIndex + 2);
            if (commaIndex < 0)
                return null;
            return text.Substring(newlineIndex + 1, commaIndex - newlineIndex - 1);
        }

        internal static void GetDataLines(string text, string dateString, ref string dateLine, ref string previousLine)
        {
            // continuous search in-place for date and extract complete lines
            int StartIndex;
            int EndIndex;
            dateLine = null;
            previousLine = null;
            // The leading newline and trailing comma match whole date fields only. Without a
            // newline before it, the first line, the header, can never match.
            StartIndex = text.IndexOf("\n" + dateString + ",", StringComparison.Ordinal);
            if (StartIndex < 0)
                return;
            EndIndex = text.IndexOf('\n', StartIndex + 1);
            if (EndIndex < 0)
                EndIndex = text.Length + 1; // End of last line fudge
            dateLine = text.Substring(StartIndex + 1, EndIndex - StartIndex - 1);
            // No previous row follows when the match is the last line or only a trailing newline
            // remains.
            if (EndIndex + 1 >= text.Length)
                return;
            StartIndex = EndIndex;
            EndIndex = text.IndexOf('\n', StartIndex + 1);
            if (EndIndex < 0)
                EndIndex = text.Length + 1;
            previousLine = text.Substring(StartIndex + 1, EndIndex - StartIndex - 1);
        }

        private static object GetDouble(string value)
        {
            double result;
            if (double.TryParse(value, NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, out result))
                return result;
            return null;
        }

        private static object GetInteger(string value)
        {
            int result;
            if (int.TryParse(value, NumberStyles.Integer, CultureInfo.InvariantCulture, out result))
                return result;
            return null;
        }

        private static object GetDateTime(string value)
        {
            DateTime result;
            if (DateTime.TryParseExact(value, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.NoCurrentDateDefault, out result))
                return result;
            return null;
        }
    }
}
