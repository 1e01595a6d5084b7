// Test helpers of the WPF view models that run under Mono (151, 090): their settings kept in memory (061's UserDbSettings
// needs Microsoft.Data.SqlClient, which Mono can't run) and the WinForms message boxes they show, read and closed.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Calvario.Configuration.Contract;

namespace CS.Tests.Shared
{
    public class MemorySettings : ISettings
    {
        public readonly Dictionary<string, object> Values = new Dictionary<string, object>();
        public bool TryReadSetting<TValue>(string key, out TValue value) { var ok = Values.TryGetValue(key, out var v); value = ok ? (TValue)v : default; return ok; }
        public bool TryReadSetting<TValue>(string category, string key, out TValue value) => TryReadSetting(key, out value);
        public void WriteSetting<TValue>(string key, TValue value, UserScope userScope) => Values[key] = value;
        public void WriteSetting<TValue>(string category, string key, TValue value, UserScope userScope) => Values[key] = value;
    }

    public static class MessageBoxes
    {
        /// <summary>Runs the action; every message box it shows is closed (no answer) and its text returned.</summary>
        public static List<string> Of(Action action)
        {
            var texts = new List<string>();
            var timer = new Timer { Interval = 50 };
            timer.Tick += (s, e) =>
            {
                foreach (var box in Application.OpenForms.Cast<Form>().Where(x => x.GetType().Name == "MessageBoxForm").ToList())
                {
                    texts.Add((string)box.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(box));
                    box.Close();
                }
            };
            timer.Start();
            try { action(); } finally { timer.Dispose(); }
            return texts;
        }
    }
}
