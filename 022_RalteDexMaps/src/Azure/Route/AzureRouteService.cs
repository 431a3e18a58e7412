/*
 * Requests driving directions between waypoints and turns the GeoJSON reply into
 * RouteServiceResult objects. The public CreateAsync overloads answer degenerate input (identical
 * endpoints, or mismatched or single-point arrays) with an empty list. Otherwise BuildRequest
 * thins the waypoints to at most 25 evenly spaced features, and the private CreateAsync posts them
 * and passes the deserialized reply to ParseResponse. ParseResponse takes the MultiLineString
 * feature of the main route and of each alternative, and ConvertFeatureToRoute flattens each one
 * into parallel latitude and longitude arrays plus a distance. Any failure along the way ends in
 * an empty collection.
 */
using NetTopologySuite.Features;
using NetTopologySuite.Geometries;
using NetTopologySuite.IO;
using NetTopologySuite.IO.Converters;
using System;
using System.Collections.ObjectModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Text;
using System.Text.Json;
using System.Text.Json.Serialization;
using System.Threading.Tasks;

namespace RalteDex.Maps.Azure.Route
{
	public class AzureRouteService: IRouteService
	{
		private readonly HttpClient			_httpClient;
		private readonly JsonSerializerOptions	_jsonSerializationOptions;

		public string		Key{ get; set; } = "";

		public AzureRouteService(HttpClient httpClient)
		{
			_httpClient				= httpClient;
			// The GeoJSON factory lets NetTopologySuite Feature and FeatureCollection types go to
			// and from GeoJSON. The enum converter writes names such as Shortest as "shortest" and
			// RoutePath as "routePath".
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

			// Identical start and stop coordinates send no request and return no routes.
			if (startLatitude != stopLatitude || startLongitude != stopLongitude)
			{
				RouteRequest	request	= BuildRequest(new double[] { startLatitude, stopLatitude }, new double[] { startLongitude, stopLongitude });

				results = await CreateAsync("route/directions?api-version=2025-01-01", request);	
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
				RouteRequest	request	= BuildRequest(latitudes, longitudes);

				results = await CreateAsync("route/directions?api-version=2025-01-01", request);	
			}
			else
			{
				results = new Collection<RouteServiceResult>();
			}

			return new ReadOnlyCollection<RouteServiceResult>(results);
		}

		private async Task<Collection<RouteServiceResult>> CreateAsync(string uri, RouteRequest requestBody)
		{
			Collection<RouteServiceResult>?	results	= null;

			try
			{
				// The body is a GeoJSON FeatureCollection of Point waypoints, with the route
				// options, including the get-only Type, as extra top-level members.
				String		bodyJson	= JsonSerializer.Serialize(requestBody, _jsonSerializationOptions);
				StringContent		content		= new StringContent(bodyJson, Encoding.UTF8, "application/geo+json");

				// The key is appended to a query string that already holds api-version, which is
				// why it starts with an ampersand.
				using (HttpResponseMessage response = await _httpClient.PostAsync(uri + "&subscription-key=" + Key, content))
				{
					if (response.IsSuccessStatusCode)
					{
						using (Stream contentStream = await response.Content.ReadAsStreamAsync())
						{
							RouteDirectionsResponse?	convertedResponse	= JsonSerializer.Deserialize<RouteDirectionsResponse>(contentStream, _jsonSerializationOptions);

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
		/// Keeps the first and last waypoints and samples the ones in between at a step of
		/// count/24, so that at most 25 features are sent. For 50 waypoints the step is about
		/// 2.083, giving indices 0, 2, 4, 6 and so on. For the 25th feature the running total
		/// reaches about 50, which floors or clamps to 49, the last waypoint. With 25 or fewer
		/// waypoints, each one is sent once.
		/// </summary>
		private static RouteRequest BuildRequest(double[] latitudes, double[] longitudes)
		{
			RouteRequest	result	= new RouteRequest();

			if (latitudes.Length == longitudes.Length && latitudes.Length > 1)
			{
				int				count					= latitudes.Length;

				result.MaxRouteCount	= 3;
				result.OptimizeRoute	= RouteDirectionOptimizeRoute.Shortest;
				result.RouteOutputOptions= new RouteOutputOption[] { RouteOutputOption.RoutePath };
				result.Features			= new Feature[Math.Min(25, count)];

				float		stepSize;

				if (count <= 25)
				{
					stepSize = 1;
				}
				else
				{
					stepSize = (float)count / 24;
				}

				float	indexF			= 0;
				int		index			= 0;
				int		featureCount	= 0;

				do
				{
					// NetTopologySuite points take (X, Y), so longitude comes first, matching
					// GeoJSON coordinate order.
					Point		point	= new Point(longitudes[index], latitudes[index]);

					result.Features[featureCount] = new Feature(point, new AttributesTable());
					
					indexF += stepSize;

					index = (int)indexF;

					// Keeps the next read in range when float accumulation lands on or past count.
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

		private static Collection<RouteServiceResult> ParseResponse(RouteDirectionsResponse response)
		{
			Collection<RouteServiceResult>	results	= new Collection<RouteServiceResult>();

			// Features with other geometry types are skipped. If more than one MultiLineString is
			// present, SingleOrDefault throws, the catch in CreateAsync absorbs the exception, and
			// the whole call returns no routes.
			IFeature?	mainRoute	= response.Features?.SingleOrDefault(x => x.Geometry.OgcGeometryType == OgcGeometryType.MultiLineString);
			RouteServiceResult?	route		= ConvertFeatureToRoute(mainRoute);

			if (route != null)
			{
				results.Add(route);
			}

			if (response.AlternativeRoutes?.Count > 0)
			{
				IFeature?		alternativeRoute;

				foreach (FeatureCollection alternative in response.AlternativeRoutes)
				{
					alternativeRoute	= alternative.SingleOrDefault(x => x.Geometry.OgcGeometryType == OgcGeometryType.MultiLineString);
					route				= ConvertFeatureToRoute(alternativeRoute);

					if (route != null)
					{
						results.Add(route);
					}
				}
			}

			return results;
		}

		/// <summary>
		/// Returns null for a missing feature. The coordinates of all line parts are copied in
		/// order into one sequence, so a MultiLineString of several legs becomes a single path. A
		/// missing or non-numeric distanceInMeters attribute leaves the distance at 0.
		/// </summary>
		private static RouteServiceResult? ConvertFeatureToRoute(IFeature? feature)
		{
			RouteServiceResult?	result	= null;

			if (feature != null)
			{
				double[]	latitudes	= new double[feature.Geometry.NumPoints];
				double[]	longitudes	= new double[feature.Geometry.NumPoints];

				for (int i = 0; i < feature.Geometry.Coordinates.Length; i++)
				{
					Coordinate	point		= feature.Geometry.Coordinates[i];

					latitudes[i] = point.Y;

					longitudes[i] = point.X;
				}

				double	distanceMeters	= 0;

				object?	distanceObject	= feature.Attributes.GetOptionalValue("distanceInMeters");

				if (distanceObject != null)
				{
					try
					{
						distanceMeters = Convert.ToDouble(distanceObject, CultureInfo.InvariantCulture);
					}
					catch {}
				}

				result = new RouteServiceResult(latitudes, longitudes, distanceMeters, "");
			}

			return result;
		}
	}

	internal sealed class RouteDirectionsResponse
	{
		public Collection<FeatureCollection>?	AlternativeRoutes{ get; set; }
		public Collection<IFeature>?			Features{ get; set; }
		public string?							Type{ get; set; }
	}

	internal sealed class RouteRequest
	{
		public Feature[]?						Features{ get; set; }
		public long								MaxRouteCount{ get; set; }
		public RouteDirectionOptimizeRoute		OptimizeRoute{ get; set; }
		public RouteOutputOption[]?				RouteOutputOptions{ get; set; }
		public string							Type{ get; }= "FeatureCollection";
	}

	public enum RouteOutputOption
	{
		Itinerary,
		RegionTravelSummary,
		RoutePath,
		RouteSummary
	}

	public enum InputWaypointType
	{
		ViaWaypoint,
		Waypoint
	}

	public enum RouteDirectionOptimizeRoute
	{
		FastestAvoidClosureWithoutTraffic,
		FastestWithTraffic,
		FastestWithoutTraffic,
		Shortest
	}
}
