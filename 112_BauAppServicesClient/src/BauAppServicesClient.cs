/*
 * Calls the generated web service client for a customer's employees or firms, then copies each
 * returned record into the client library's contract types, wrapped in an Ardalis Result. Each
 * call builds a new service client from the injected HTTP client factory and the configured
 * endpoint. Any exception becomes an error result instead of being thrown.
 */
using Ardalis.Result;
using BauAppServices.Client.Contract;
using Calvario.Mapping;
using System;
using System.Collections.Generic;
using System.Net.Http;
using System.Reflection;
using System.Threading.Tasks;

namespace BauAppServices.Client
{
	public class BauAppServicesClient : IBauAppServicesClient
	{
		private readonly IHttpClientFactory _httpClientFactory;
		private readonly BauAppServicesConfiguration _configuration;

		public BauAppServicesClient(IHttpClientFactory httpClientFactory, BauAppServicesConfiguration configuration)
		{
			_httpClientFactory = httpClientFactory;
			_configuration = configuration;
		}

		/// <summary>
		/// Built anew for each request, so no service client is shared between calls, and the
		/// endpoint is read from the configuration at that moment.
		/// </summary>
		private swaggerClient CreateApiClient()
		{
			var httpClient = _httpClientFactory.CreateClient();
			return new swaggerClient(_configuration.Endpoint, httpClient);
		}

		public async Task<Result<List<VelvelorMitarbeiter>>> GetMitarbeiterByKundeAsync(string kundeNr, string mitarbeiterNr, string mitarbeiterPWD, string appCode, string secret)
		{
			try
			{
				var response = await CreateApiClient().GetMitarbeiterByKundeV1Async(kundeNr, mitarbeiterNr, mitarbeiterPWD, appCode, secret);
				List<VelvelorMitarbeiter> result = new List<VelvelorMitarbeiter>();
				foreach (var item in response)
				{
					VelvelorMitarbeiter wmitarbeiter = new VelvelorMitarbeiter();
					// Copies the public instance members of the service record onto the new
					// contract object.
					Mapper.Map(item, wmitarbeiter, BindingFlags.Instance | BindingFlags.Public);
					result.Add(wmitarbeiter);
				}
				return result;
			}
			catch (Exception ex)
			{
				// Only the exception message is kept; the caller gets an error result and never
				// sees the exception or its stack trace.
				return Result<List<VelvelorMitarbeiter>>.Error(ex.Message);
			}
		}

		public async Task<Result<List<Contract.XVELVELORGlobal_Sichten>>> GetFirmenByKundeAsync(string kundeNr, string mitarbeiterNr, string mitarbeiterPWD, string appCode, string secret)
		{
			try
			{
				var response = await CreateApiClient().GetFirmenByKundeV1Async(kundeNr, mitarbeiterNr, mitarbeiterPWD, appCode, secret);
				List<Contract.XVELVELORGlobal_Sichten> result = new List<Contract.XVELVELORGlobal_Sichten>();
				foreach (var item in response)
				{
					Contract.XVELVELORGlobal_Sichten wfirmen = new Contract.XVELVELORGlobal_Sichten();
					Mapper.Map(item, wfirmen, BindingFlags.Instance | BindingFlags.Public);
					result.Add(wfirmen);
				}
				return result;
			}
			catch (Exception ex)
			{
				return Result<List<Contract.XVELVELORGlobal_Sichten>>.Error(ex.Message);
			}
		}
	}
}
