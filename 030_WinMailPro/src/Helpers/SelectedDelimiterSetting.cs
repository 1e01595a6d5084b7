/*
 * Settings record that pairs a Windows user name with the delimiters that user selected; both
 * members are required when it is created.
 */
using System.Collections.Generic;
using System.Security.Cryptography;



namespace WinMailPro.Helpers
{
    internal class SelectedDelimiterSetting
    {
        public required string WindowsUserName { get; set; }
        public required List<string> Delimiters { get; set; }
        
        
    }
}
