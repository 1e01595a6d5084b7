using Dokumentenmanagement.OnlineUnterschrift;
using System;
using System.Collections.Generic;

namespace Dokumentenmanagement.Utils
{
	public static class OnlineUnterschriftWebServiceLocator
	{
		public const string ProductionBaseAddress = "https://signing.example";
		public const string TestBaseAddress = "https://signing-test.example";

		private static Dictionary<string, UnterschriftServerAccess> _ServiceDict = new Dictionary<string, UnterschriftServerAccess>(StringComparer.OrdinalIgnoreCase);

		/// <summary>
		/// Liefert einen Service wie angegeben.
		/// </summary>
		///<param name="baseAddress">Leer=ProductionBaseAddress, sonst BaseAddress</param>
		public static UnterschriftServerAccess GetWebService(string baseAddress)
		{
			if (string.IsNullOrEmpty(baseAddress))
			{
				baseAddress = ProductionBaseAddress;
			}

			UnterschriftServerAccess service;
			if (!_ServiceDict.TryGetValue(baseAddress, out service))
			{
				service = new UnterschriftServerAccess(baseAddress);
				_ServiceDict[baseAddress] = service;
			}
			return service;
		}

	}
}
