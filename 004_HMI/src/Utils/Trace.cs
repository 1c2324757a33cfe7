/*
 * Writes log messages to the console, filtered by one process-wide level kept in static state.
 * Levels are cumulative: at WarningLevel, Error and Warning messages print and Info messages do
 * not, while the default Off prints none of them. Debug ignores the level and has its own switch,
 * which is on by default. The If variants put a caller-supplied condition in front of the same
 * checks.
 */
using System;

namespace HMI.Utils
{
    class Trace
    {
        public static readonly int Off = 0;
        public static readonly int ErrorLevel = 1;
        public static readonly int WarningLevel = 2;
        public static readonly int InfoLevel = 3;

        static private int currLevel = Off;

        static private bool debugEnabled = true;
        
        public static void SetTraceLevel(int newLevel)
        {
            // Any int is accepted. Values above InfoLevel act like InfoLevel, and values below
            // ErrorLevel act like Off.
            currLevel = newLevel;
        }

        public static void EnableDebug(bool isEnabled)
        {
            debugEnabled = isEnabled;
        }

        public static void Info (String message)
        {
            if (currLevel >= Trace.InfoLevel) Console.WriteLine(message);
        }

        public static void Warning(String message)
        {
            if (currLevel >= Trace.WarningLevel) Console.WriteLine(message);
        }

        public static void Error(String message)
        {
            if (currLevel >= Trace.ErrorLevel) Console.WriteLine(message);
        }

        public static void Debug(String message)
        {
            if (debugEnabled) Console.WriteLine(message);
        }

        public static void InfoIf(String message, bool traceIf)
        {
            if (traceIf) Info(message);
        }

        public static void WarningIf(String message, bool traceIf)
        {
            if (traceIf) Warning(message);
        }

        public static void ErrorIf(String message, bool traceIf)
        {
            if (traceIf) Error(message);
        }

        public static void DebugIf(String message, bool traceIf)
        {
            if (traceIf) Debug(message);
        }
    }
}
