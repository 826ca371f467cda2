using Newtonsoft.Json;

namespace Meltazo.Calibration.Devices.XM
{
	/// <summary>
	/// Helper class for converting to or from json.
	/// </summary>
	public static class XM60ConfigurationFromJsonHelper
	{
		/// <summary>
		/// Converts from json to <see cref="XM60Configuration"/>.
		/// </summary>
		/// <param name="json">Json string.</param>
		/// <returns><see cref="XM60Configuration"/> object.</returns>
		public static XM60Configuration ConvertFromJsonString(string json)
		{
			var settings = new JsonSerializerSettings
			{
				StringEscapeHandling = StringEscapeHandling.EscapeHtml
			};

			// EscapeHtml affects only how strings are written, so on read it changes nothing.
			return JsonConvert.DeserializeObject<XM60Configuration>(json, settings);
		}

		/// <summary>
		/// Converts from <see cref="XM60Configuration"/> to json.
		/// </summary>
		/// <param name="config"><see cref="XM60Configuration"/> object.</param>
		/// <returns>Json string.</returns>
		public static string ConvertToJsonString(XM60Configuration config)
		{
			var settings = new JsonSerializerSettings
			{
				StringEscapeHandling = StringEscapeHandling.EscapeHtml,
				DateFormatString = "yyyy-MM-dd"
			};

			return JsonConvert.SerializeObject(config, settings);
		}
	}
}
