using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Text.Json;
using System.Text.RegularExpressions;
using System.Threading.Tasks;

namespace RalteDex.Maps.Azure.Render
{
	public class AzureAttributionService
	{
		private readonly HttpClient				_httpClient;
		private readonly JsonSerializerOptions	_jsonSerializationOptions;
		private readonly Regex					_regex;

		/// <summary>
		/// Sent as the subscription-key query parameter of every request, so set it before calling.
		/// </summary>
		public string		Key{ get; set; } = "";

		public AzureAttributionService(HttpClient httpClient)
		{
			_httpClient		= httpClient;
			_regex			= new Regex(@"<a[^>]*>(.*?)<\/a>");
			_jsonSerializationOptions	= new JsonSerializerOptions
										  {
											  PropertyNamingPolicy	= JsonNamingPolicy.CamelCase
										  };
		}

		public async Task<ReadOnlyCollection<string>> GetAttributionAsync(string tilesetId, int zoom, double southwestLongitude, double southwestLatitude, double northeastLongitude, double northeastLatitude)
		{
			// Invariant formatting keeps the doubles culture-neutral. For example, 12.5 stays
			// "12.5" rather than "12,5", which would corrupt the comma-separated bounds list. The
			// path is relative, so the HttpClient needs a BaseAddress.
			string					uri			= FormattableString.Invariant($"map/attribution?api-version=2024-04-01&tilesetId={tilesetId}&zoom={zoom}&bounds={southwestLongitude},{southwestLatitude},{northeastLongitude},{northeastLatitude}&subscription-key={Key}");
			MapAttributionResponse	response	= await GetResponseAsync(uri);

			List<string>	results	= new List<string>();

			if (response.Copyrights?.Count > 0)
			{
				foreach (string copyright in response.Copyrights.Where(x => string.IsNullOrEmpty(x) == false))
				{
					Match attributionMatch = _regex.Match(copyright);

					// Group 1 is the captured link text, which is HTML-decoded so that entities
					// such as &amp; become plain characters.
					if (attributionMatch.Success && attributionMatch.Groups.Count > 0)
					{
						string	organization	= attributionMatch.Groups[1].Value;

						organization = WebUtility.HtmlDecode(organization);

						results.Add(organization);
					}
				}
			}

			return new ReadOnlyCollection<string>(results);
		}

		/// <summary>
		/// Sends one request per tileset, one after another, and joins the names in tileset order,
		/// so the same organization can appear more than once.
		/// </summary>
		public async Task<ReadOnlyCollection<string>> GetAttributionAsync(IEnumerable<string> tilesetIds, int zoom, double southwestLongitude, double southwestLatitude, double northeastLongitude, double northeastLatitude)
		{
			List<string>	copyrights	= new List<string>();

			foreach (string tilesetId in tilesetIds)
			{
				string					uri			= FormattableString.Invariant($"map/attribution?api-version=2024-04-01&tilesetId={tilesetId}&zoom={zoom}&bounds={southwestLongitude},{southwestLatitude},{northeastLongitude},{northeastLatitude}&subscription-key={Key}");
				MapAttributionResponse	response	= await GetResponseAsync(uri);

				if (response.Copyrights?.Count > 0)
				{
					foreach (string copyright in response.Copyrights.Where(x => string.IsNullOrEmpty(x) == false))
					{
						Match attributionMatch = _regex.Match(copyright);

						if (attributionMatch.Success && attributionMatch.Groups.Count > 0)
						{
							string	organization	= attributionMatch.Groups[1].Value;

							organization = WebUtility.HtmlDecode(organization);
							
							copyrights.Add(organization);
						}
					}
				}
			}

			return new ReadOnlyCollection<string>(copyrights);
		}

		private async Task<MapAttributionResponse> GetResponseAsync(string uri)
		{
			MapAttributionResponse?	results	= null;

			try
			{
				using (HttpResponseMessage response = await _httpClient.GetAsync(uri))
				{
					if (response.IsSuccessStatusCode)
					{
						using (Stream contentStream = await response.Content.ReadAsStreamAsync())
						{
							results = JsonSerializer.Deserialize<MapAttributionResponse>(contentStream, _jsonSerializationOptions);
						}
					}
				}
			}
			catch {}

			if (results == null)
			{
				results = new MapAttributionResponse{ Copyrights = new Collection<string>() };
			}

			return results;
		}
	}

	internal sealed class	MapAttributionResponse
	{
		public Collection<string>?	Copyrights{ get; set; }
	}
}
