/*
 * Per-class logger that writes each message, with a timestamp, level and class name, to standard
 * error, to Trace, to both or to neither. The two thresholds default to Worm for the console and
 * Info for Trace. A level passes a threshold when its LogLevel value is at least the threshold's
 * value.
 */
using System;
using System.Diagnostics;

namespace TORVATRA.Log
{
    /// <summary>
    /// クラスごとのログ出力。
    /// ConsoleOutputLevel 以上は標準エラーへ、FileOutputLevel 以上は Trace（設定されたリスナー）へ出力します。
    /// </summary>
    public class Logger : ILogger
    {
        public Logger(Type type)
        {
            // A null type gives an empty name.
            this.name = type == null ? "" : type.Name;
            this.ConsoleOutputLevel = LogLevel.Worm;
            this.FileOutputLevel = LogLevel.Info;
        }

        public LogLevel ConsoleOutputLevel { get; set; }
        public LogLevel FileOutputLevel { get; set; }

        public void Fatal(string message) { Write(LogLevel.Fatal, message, null); }
        public void Fatal(string message, Exception exception) { Write(LogLevel.Fatal, message, exception); }
        public void Error(string message) { Write(LogLevel.Error, message, null); }
        public void Error(string message, Exception exception) { Write(LogLevel.Error, message, exception); }
        public void Worm(string message) { Write(LogLevel.Worm, message, null); }
        public void Worm(string message, Exception exception) { Write(LogLevel.Worm, message, exception); }
        public void Info(string message) { Write(LogLevel.Info, message, null); }
        public void Debug(string message) { Write(LogLevel.Debug, message, null); }

        private void Write(LogLevel level, string message, Exception exception)
        {
            // Returns before any formatting when the level is below both thresholds.
            if (level < ConsoleOutputLevel && level < FileOutputLevel) { return; }
            // The line holds the time to milliseconds, the level in brackets, the class name and
            // the message, followed by the exception's full text after a space when there is one.
            string line = string.Format("{0:yyyy/MM/dd HH:mm:ss.fff} [{1}] {2} {3}{4}", DateTime.Now, level, name, message,
                exception == null ? "" : " " + exception);
            // The two checks are independent, so one message can go to both outputs.
            if (level >= ConsoleOutputLevel) { Console.Error.WriteLine(line); }
            if (level >= FileOutputLevel) { Trace.WriteLine(line); }
        }

        private readonly string name;
    }
}
