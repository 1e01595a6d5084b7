using System;

namespace Dravitia.AVA.Converter.Vault
{
    /// <summary>
    /// Stand-in for the older project deserializer of the converter library, which is not in the
    /// repository: workbooks whose Config sheet says version 1 carry the project in that older JSON
    /// form. No reader for it exists here, so such a workbook is refused with a clear message.
    /// </summary>
    internal static class VaultBoy
    {
        public static Project DeserializeFromJsonVault(string json)
        {
            throw new NotSupportedException("The project in this workbook is stored in the version 1 (vault) form, which this converter cannot read; export it again to get version 2.");
        }
    }
}
