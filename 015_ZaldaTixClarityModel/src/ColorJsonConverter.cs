/*
 * Converts System.Drawing.Color values to and from JSON by their color name, so a named color such
 * as Red is stored as the string "Red". Reading a null or empty string gives Color.Empty.
 */
using System;
using System.Text.Json.Serialization;
using System.Text.Json;
using System.Drawing;

namespace ZaldaTix.Clarity.Model
{
    public class ColorJsonConverter : JsonConverter<Color>
    {
        public override Color Read(ref Utf8JsonReader reader, Type typeToConvert, JsonSerializerOptions options)
        {
            // GetString returns null for a JSON null token, which is what Write emits for unnamed
            // colors, and that null falls through to Color.Empty.
            var colorName = reader.GetString();

            if (!string.IsNullOrEmpty(colorName))
            {
                return Color.FromName(colorName);
            }

            return Color.Empty;
        }

        public override void Write(Utf8JsonWriter writer, Color value, JsonSerializerOptions options)
        {
            // Unnamed colors are written as null, which reads back as an empty color.
            if (value.IsNamedColor)
            {
                writer.WriteStringValue(value.Name);
            }
            else
            {
                writer.WriteNullValue();
            }
        }
    }
}
