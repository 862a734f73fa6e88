// Stands in for Google's Geocoding and Directions JSON web services (geocode/json and
// directions/json), which Geodesics calls. It answers on http://127.0.0.1:<port>/ from the table
// of places in places.csv beside it, with the fields that Geodesics reads.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using Newtonsoft.Json.Linq;

namespace MapsService
{
    class Place
    {
        public string Name, Address, Country, Locality, PlaceId, LocationType;
        public double Lat, Lng;
    }

    static class Program
    {
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
        static readonly Dictionary<string, double> SpeedKmh = new Dictionary<string, double>
        {
            { "walking", 5 }, { "bicycling", 15 }, { "driving", 60 }
        };
        static List<Place> places;

        static int Main(string[] args)
        {
            if (args.Length < 1) { Console.Error.WriteLine("usage: MapsService <port>"); return 2; }
            places = File.ReadLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "places.csv")).Skip(1)
                .Where(l => l.Trim() != "")
                .Select(l => Regex.Split(l, ",(?=(?:[^\"]*\"[^\"]*\")*[^\"]*$)").Select(f => f.Trim('"')).ToArray())
                .Select(f => new Place { Name = f[0], Address = f[1], Lat = double.Parse(f[2], Inv), Lng = double.Parse(f[3], Inv), Country = f[4], Locality = f[5], PlaceId = f[6], LocationType = f[7] })
                .ToList();
            var prefix = "http://127.0.0.1:" + args[0] + "/";
            var listener = new HttpListener();
            listener.Prefixes.Add(prefix);
            listener.Start();
            Console.CancelKeyPress += (s, e) => { e.Cancel = true; listener.Stop(); };
            Console.WriteLine("MapsService listening on " + prefix);
            while (listener.IsListening)
            {
                HttpListenerContext context;
                try { context = listener.GetContext(); }
                catch (Exception) { break; } // stopped
                Task.Run(() => Answer(context));
            }
            return 0;
        }

        static void Answer(HttpListenerContext context)
        {
            var q = context.Request.QueryString;
            var path = context.Request.Url.AbsolutePath;
            JObject reply;
            if (path.EndsWith("/geocode/json")) reply = Geocode(q["address"], q["key"]);
            else if (path.EndsWith("/directions/json")) reply = Directions(q["origin"], q["destination"], q["mode"], q["key"]);
            else { context.Response.StatusCode = 404; context.Response.Close(); return; }
            var bytes = Encoding.UTF8.GetBytes(reply.ToString());
            context.Response.ContentType = "application/json; charset=UTF-8";
            context.Response.ContentLength64 = bytes.Length;
            context.Response.OutputStream.Write(bytes, 0, bytes.Length);
            context.Response.Close();
        }

        static Place Find(string text)
        {
            // Only a place whose name in the table contains the text is found, the first such row
            // first, where the service geocodes free-form addresses.
            return string.IsNullOrWhiteSpace(text) ? null
                : places.FirstOrDefault(p => p.Name.IndexOf(text.Trim(), StringComparison.OrdinalIgnoreCase) >= 0);
        }

        static JObject Status(string status, string array)
        {
            return new JObject { { array, new JArray() }, { "status", status } };
        }

        static JObject Geocode(string address, string key)
        {
            // Any non-empty key is accepted here, where the service checks the key.
            if (string.IsNullOrEmpty(key)) return Status("REQUEST_DENIED", "results");
            if (string.IsNullOrWhiteSpace(address)) return Status("INVALID_REQUEST", "results");
            var p = Find(address);
            if (p == null) return Status("ZERO_RESULTS", "results");
            var result = new JObject
            {
                { "address_components", new JArray(
                    new JObject { { "long_name", p.Locality }, { "types", new JArray("locality", "political") } },
                    new JObject { { "long_name", p.Country }, { "types", new JArray("country", "political") } }) },
                { "formatted_address", p.Address },
                { "geometry", new JObject { { "location", new JObject { { "lat", p.Lat }, { "lng", p.Lng } } }, { "location_type", p.LocationType } } },
                { "place_id", p.PlaceId }
            };
            return new JObject { { "results", new JArray(result) }, { "status", "OK" } };
        }

        static JObject Directions(string origin, string destination, string mode, string key)
        {
            if (string.IsNullOrEmpty(key)) return Status("REQUEST_DENIED", "routes");
            if (string.IsNullOrEmpty(mode)) mode = "driving"; // the service's default mode
            // The service also takes transit mode, which gets INVALID_REQUEST here.
            if (!SpeedKmh.ContainsKey(mode) || string.IsNullOrWhiteSpace(origin) || string.IsNullOrWhiteSpace(destination))
                return Status("INVALID_REQUEST", "routes");
            Place a = Find(origin), b = Find(destination);
            if (a == null || b == null) return Status("NOT_FOUND", "routes"); // a place could not be geocoded
            // The distance is the great circle between the coordinates, not the length of a road
            // or path as the service gives it.
            var metres = (int)Math.Round(GreatCircleKm(a, b) * 1000);
            // The time is that distance at a fixed speed for the mode, with no route or traffic.
            var seconds = (int)Math.Round(metres / (SpeedKmh[mode] / 3.6));
            var leg = new JObject
            {
                { "distance", new JObject { { "text", (metres / 1000.0).ToString("#,0.#", Inv) + " km" }, { "value", metres } } },
                { "duration", new JObject { { "text", DurationText(seconds) }, { "value", seconds } } },
                { "start_address", a.Address },
                { "end_address", b.Address }
            };
            var route = new JObject { { "legs", new JArray(leg) } };
            return new JObject { { "routes", new JArray(route) }, { "status", "OK" } };
        }

        // Haversine distance on the Earth's mean radius, 6371.0088 km.
        static double GreatCircleKm(Place a, Place b)
        {
            double rad = Math.PI / 180, dlat = (b.Lat - a.Lat) * rad, dlng = (b.Lng - a.Lng) * rad;
            var h = Math.Pow(Math.Sin(dlat / 2), 2) + Math.Cos(a.Lat * rad) * Math.Cos(b.Lat * rad) * Math.Pow(Math.Sin(dlng / 2), 2);
            return 2 * 6371.0088 * Math.Asin(Math.Min(1, Math.Sqrt(h)));
        }

        // As the service writes it, e.g. "5 hours 43 mins" or "1 min".
        static string DurationText(int seconds)
        {
            int minutes = (int)Math.Round(seconds / 60.0), hours = minutes / 60, mins = minutes % 60;
            var text = mins + (mins == 1 ? " min" : " mins");
            return hours == 0 ? text : hours + (hours == 1 ? " hour " : " hours ") + text;
        }
    }
}
