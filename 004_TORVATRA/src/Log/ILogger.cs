/*
 * Logging contract: Fatal, Error and Worm take an optional exception, while Info and Debug take
 * only a message.
 */
using System;

namespace TORVATRA.Log
{
    public interface ILogger
    {
        LogLevel ConsoleOutputLevel { get; set; }
        LogLevel FileOutputLevel { get; set; }
        void Fatal(string message);
        void Fatal(string message, Exception exception);
        void Error(string message);
        void Error(string message, Exception exception);
        void Worm(string message);
        void Worm(string message, Exception exception);
        void Info(string message);
        void Debug(string message);
    }

    /// <summary>
    /// Ordered by value from Debug (0) to Fatal (4), with NONE (5) above all; ConsoleOutputLevel
    /// and FileOutputLevel take these values.
    /// </summary>
    public enum LogLevel
    {
        Debug = 0,
        Info = 1,
        Worm = 2,
        Error = 3,
        Fatal = 4,
        NONE = 5,
    }
}
