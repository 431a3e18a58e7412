/*
 * Snaps a sequence of GPS points to the road network and returns the snapped path as a single
 * RouteServiceResult. The public overloads answer identical endpoints, mismatched arrays and
 * arrays of fewer than two points with an empty list. Otherwise BuildRequest samples at most 100
 * points, the private CreateAsync posts them as GeoJSON, and ParseResponse converts the returned
 * point features. Non-success statuses, null deserializations and exceptions all produce an empty
 * list.
 */
using NetTopologySuite.Features;
using NetTopologySuite.Geometries;
using NetTopologySuite.IO;
using NetTopologySuite.IO.Converters;
using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Net.Http;
using System.Text;
using System.Text.Json;
using System.Text.Json.Serialization;
using System.Threading.Tasks;

namespace RalteDex.Maps.Azure.Route
{
	public class SnapToRoadsService : IRouteService
	{
		private readonly HttpClient			_httpClient;
		private readonly JsonSerializerOptions	_jsonSerializationOptions;

		public string		Key{ get; set; } = "";

		public SnapToRoadsService(HttpClient httpClient)
		{
			_httpClient				= httpClient;
			_jsonSerializationOptions	= new JsonSerializerOptions
										  {
											  PropertyNamingPolicy	= JsonNamingPolicy.CamelCase,
											  Converters			=
											  {
												  new GeoJsonConverterFactory(),
												  new JsonStringEnumConverter(JsonNamingPolicy.CamelCase)
											  }
										  };
		}

		public async Task<ReadOnlyCollection<RouteServiceResult>> CreateAsync(double startLatitude, double startLongitude, double stopLatitude, double stopLongitude)
		{
			Collection<RouteServiceResult>	results;

			if (startLatitude != stopLatitude || startLongitude != stopLongitude)
			{
				SnapToRoadsRequest	request	= BuildRequest(new double[] { startLatitude, stopLatitude }, new double[] { startLongitude, stopLongitude });

				results = await CreateAsync(request);	
			}
			else
			{
				results = new Collection<RouteServiceResult>();
			}

			return new ReadOnlyCollection<RouteServiceResult>(results);
		}

		public async Task<ReadOnlyCollection<RouteServiceResult>> CreateAsync(double[] latitudes, double[] longitudes)
		{
			Collection<RouteServiceResult>	results;

			if (latitudes.Length == longitudes.Length && latitudes.Length > 1)
			{
				SnapToRoadsRequest	request	= BuildRequest(latitudes, longitudes);

				results = await CreateAsync(request);	
			}
			else
			{
				results = new Collection<RouteServiceResult>();
			}

			return new ReadOnlyCollection<RouteServiceResult>(results);
		}

		private async Task<Collection<RouteServiceResult>> CreateAsync(SnapToRoadsRequest requestBody)
		{
			Collection<RouteServiceResult>?	results	= null;

			try
			{
				// The URI is relative, so the HttpClient's BaseAddress must end with a slash for
				// "route/" to be appended to its path instead of replacing its last segment.
				Uri					requestUri		= new Uri("route/snapToRoads?api-version=2025-01-01&subscription-key=" + Key, UriKind.Relative);
				String				bodyJson		= JsonSerializer.Serialize(requestBody, _jsonSerializationOptions);
				StringContent		content			= new StringContent(bodyJson, Encoding.UTF8, "application/geo+json");

				using (HttpResponseMessage response = await _httpClient.PostAsync(requestUri, content))
				{
					if (response.IsSuccessStatusCode)
					{
						using (Stream contentStream = await response.Content.ReadAsStreamAsync())
						{
							SnapToRoadsResponse?	convertedResponse	= JsonSerializer.Deserialize<SnapToRoadsResponse>(contentStream, _jsonSerializationOptions);

							if (convertedResponse != null)
							{
								results = ParseResponse(convertedResponse);
							}
						}
					}
				}
			}
			catch {}

			if (results == null)
			{
				results	= new Collection<RouteServiceResult>();
			}

			return results;
		}

		/// <summary>
		/// Uses the same sampling as the directions request, but with a 100-point cap and a step of
		/// count/99. For 198 points the step is exactly 2, so indices 0, 2, ..., 196 are sent, and
		/// the index of 198 computed for the 100th feature is clamped to 197. The final point is
		/// therefore kept.
		/// </summary>
		private static SnapToRoadsRequest BuildRequest(double[] latitudes, double[] longitudes)
		{
			SnapToRoadsRequest	result	= new();

			if (latitudes.Length == longitudes.Length && latitudes.Length > 1)
			{
				int				count					= latitudes.Length;

				result.Features			= new Feature[Math.Min(100, count)];

				float			stepSize;

				if (count <= 100)
				{
					stepSize = 1;
				}
				else
				{
					stepSize = (float)count / 99;
				}

				float	indexF			= 0;
				int		index			= 0;
				int		featureCount	= 0;

				do
				{
					Point		point	= new Point(longitudes[index], latitudes[index]);

					result.Features[featureCount] = new Feature(point, new AttributesTable());
					
					indexF += stepSize;

					index = (int)indexF;

					if (index >= count)
					{
						index = count - 1;
					}

					featureCount++;
				}
				while (featureCount < result.Features.Length);
			}

			return result;
		}

		private static Collection<RouteServiceResult> ParseResponse(SnapToRoadsResponse response)
		{
			Collection<RouteServiceResult>	results	= new Collection<RouteServiceResult>();

			RouteServiceResult?	route		= ConvertFeatureToRoute(response.Features);

			if (route != null)
			{
				results.Add(route);
			}

			return results;
		}

		/// <summary>
		/// Returns null when the response has no features. Each feature contributes one point,
		/// taken from its geometry's first coordinate, in response order. The distance is always 0
		/// because no length is read from the response.
		/// </summary>
		private static RouteServiceResult? ConvertFeatureToRoute(Collection<IFeature>? points)
		{
			RouteServiceResult?	result	= null;

			if (points?.Count > 0)
			{
				double[]	latitudes	= new double[points.Count];
				double[]	longitudes	= new double[points.Count];

				for (int i = 0; i < points.Count; i++)
				{
					Coordinate	coordinate	= points[i].Geometry.Coordinate;

					latitudes[i] = coordinate.Y;

					longitudes[i] = coordinate.X;
				}

				double	distanceMeters	= 0;

				result = new RouteServiceResult(latitudes, longitudes, distanceMeters, "");
			}

			return result;
		}
	}

	internal sealed class SnapToRoadsRequest
	{
		public Feature[]?						Features{ get; set; }
		public bool								IncludeSpeedLimit{ get; set; }
		/// <summary>
		/// Interpolate defaults to true and IncludeSpeedLimit to false. RouteOutputOptions stays
		/// null because BuildRequest never sets it.
		/// </summary>
		public bool								Interpolate{ get; set; }= true;
		public RouteOutputOption[]?				RouteOutputOptions{ get; set; }
		public string							Type{ get; }= "FeatureCollection";
	}

	internal sealed class SnapToRoadsResponse
	{
		public Collection<IFeature>?			Features{ get; set; }
	}
}
