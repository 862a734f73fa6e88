// Stands in for Google's Open Location Code library (not served), written from the published format:
// five latitude/longitude pairs of base-20 symbols (20, 1, 0.05, 0.0025, 0.000125 degrees), then
// symbols that each split the cell into 5 rows by 4 columns; '+' after the eighth symbol, and '0'
// padding up to it for codes shorter than eight.
using System;

namespace Google.OpenLocationCode
{
    public class OpenLocationCode
    {
        const string Alphabet = "23456789CFGHJMPQRVWX";
        // Units per degree of the finest cell of a 15-symbol code: 8000 (0.000125 degrees) times 5^5
        // rows and 4^5 columns. Working in these whole units keeps rounding out of the symbols.
        const long LatScale = 25000000, LonScale = 8192000;

        public OpenLocationCode(double latitude, double longitude, int codeLength = 10)
        {
            if (codeLength < 2 || codeLength > 15 || (codeLength < 10 && codeLength % 2 == 1))
                throw new ArgumentException("Invalid code length " + codeLength);
            latitude = Math.Min(Math.Max(latitude, -90), 90);
            // 90 would fall outside the grid, so it moves down into the cell below it.
            if (latitude == 90)
                latitude -= codeLength <= 10 ? Math.Pow(20, 2 - codeLength / 2) : 0.000125 / Math.Pow(5, codeLength - 10);
            longitude = (longitude % 360 + 540) % 360 - 180;
            long lat = (long)Math.Floor(Math.Round((latitude + 90) * LatScale, 6));
            long lon = (long)Math.Floor(Math.Round((longitude + 180) * LonScale, 6)) % (360 * LonScale);

            var digits = new char[15];
            for (int i = 14; i >= 10; i--)
            {
                digits[i] = Alphabet[(int)(lat % 5 * 4 + lon % 4)];
                lat /= 5;
                lon /= 4;
            }
            for (int i = 8; i >= 0; i -= 2)
            {
                digits[i] = Alphabet[(int)(lat % 20)];
                digits[i + 1] = Alphabet[(int)(lon % 20)];
                lat /= 20;
                lon /= 20;
            }
            Code = new string(digits, 0, codeLength).PadRight(8, '0').Insert(8, "+");
        }

        public string Code { get; }

        // The cell of a full code (case-insensitive); a short or invalid code throws ArgumentException.
        public static CodeArea Decode(string code)
        {
            if (!IsValid(code) || code.IndexOf('+') != 8 || Alphabet.IndexOf(char.ToUpperInvariant(code[0])) > 8 || Alphabet.IndexOf(char.ToUpperInvariant(code[1])) > 17)
                throw new ArgumentException("Not a valid full code: " + code);
            string digits = code.ToUpperInvariant().Replace("+", "").Replace("0", "");
            long lat = 0, lon = 0, latPlace = 400 * LatScale, lonPlace = 400 * LonScale;
            for (int i = 0; i < Math.Min(digits.Length, 15); i++)
            {
                int d = Alphabet.IndexOf(digits[i]);
                if (i >= 10)
                {
                    latPlace /= 5;
                    lonPlace /= 4;
                    lat += d / 4 * latPlace;
                    lon += d % 4 * lonPlace;
                }
                else if (i % 2 == 0)
                    lat += d * (latPlace /= 20);
                else
                    lon += d * (lonPlace /= 20);
            }
            return new CodeArea((double)lat / LatScale - 90, (double)lon / LonScale - 180,
                (double)(lat + latPlace) / LatScale - 90, (double)(lon + lonPlace) / LonScale - 180);
        }

        // True for a full or short code: one '+' at an even position from 2 to 8, symbols only
        // (any case), '0' padding in pairs directly before the '+' of a full code with nothing after
        // it, and never a single symbol after the '+'.
        public static bool IsValid(string code)
        {
            if (code == null) return false;
            code = code.ToUpperInvariant();
            int sep = code.IndexOf('+');
            if (sep < 2 || sep > 8 || sep % 2 == 1 || sep != code.LastIndexOf('+') || code.Length == sep + 2)
                return false;
            int pad = code.IndexOf('0');
            if (pad < 0)
                pad = sep;
            else if (pad == 0 || sep < 8 || code.Length > sep + 1 || (sep - pad) % 2 == 1 || code.Substring(pad, sep - pad).Trim('0') != "")
                return false;
            for (int i = 0; i < code.Length; i++)
                if ((i < pad || i > sep) && Alphabet.IndexOf(code[i]) < 0)
                    return false;
            return true;
        }
    }

    public class CodeArea
    {
        internal CodeArea(double southLatitude, double westLongitude, double northLatitude, double eastLongitude)
        {
            SouthLatitude = southLatitude;
            WestLongitude = westLongitude;
            NorthLatitude = northLatitude;
            EastLongitude = eastLongitude;
        }

        public double SouthLatitude { get; }
        public double WestLongitude { get; }
        public double NorthLatitude { get; }
        public double EastLongitude { get; }
        public double CenterLatitude => (SouthLatitude + NorthLatitude) / 2;
        public double CenterLongitude => (WestLongitude + EastLongitude) / 2;
    }
}
