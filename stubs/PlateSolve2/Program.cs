// Stand-in for the plate-solve program that the autofocus script runs on each image; here it only
// measures the star. It is started as
//     PlateSolve2.exe <image.fits>
// reads the 16-bit FITS image, and writes <image>.diameter.txt beside it (key=value lines):
//     stars=1                 (0 when no pixel stands out of the background noise)
//     diameter_px=7.412       (the star's full width at half maximum, in image pixels)
// or, when the image cannot be read, error=<reason> (exit code 1).
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;

static class Program
{
    static int Main(string[] args)
    {
        string image = args.Length > 0 ? args[0] : "";
        string result = Path.ChangeExtension(image, ".diameter.txt");
        try
        {
            double[] pixels = ReadFits(image);
            double[] sorted = pixels.OrderBy(p => p).ToArray();
            double background = sorted[sorted.Length / 2];
            double noise = Math.Max(1, background - sorted[sorted.Length / 10]);
            double peak = sorted[sorted.Length - 1];
            string text;
            if (peak - background < 10 * noise)
            {
                text = "stars=0\n";
            }
            else
            {
                double halfMax = background + (peak - background) / 2;
                int count = pixels.Count(p => p >= halfMax);
                double diameter = 2 * Math.Sqrt(count / Math.PI);
                text = "stars=1\ndiameter_px=" + diameter.ToString("0.000", CultureInfo.InvariantCulture) + "\n";
            }
            File.WriteAllText(result, text);
            return 0;
        }
        catch (Exception e)
        {
            try { File.WriteAllText(result, "error=" + e.Message.Replace('\n', ' ') + "\n"); } catch { }
            return 1;
        }
    }

    static double[] ReadFits(string path)
    {
        byte[] bytes = File.ReadAllBytes(path);
        int width = 0, height = 0, bitpix = 0, offset = 0;
        double bzero = 0, bscale = 1;
        for (; ; offset += 80)
        {
            if (offset + 80 > bytes.Length) throw new InvalidDataException("No END card");
            string card = Encoding.ASCII.GetString(bytes, offset, 80);
            string key = card.Substring(0, 8).Trim();
            if (key == "END") break;
            if (card.Length < 10 || card[8] != '=') continue;
            string value = card.Substring(10).Split('/')[0].Trim();
            switch (key)
            {
                case "BITPIX": bitpix = int.Parse(value, CultureInfo.InvariantCulture); break;
                case "NAXIS1": width = int.Parse(value, CultureInfo.InvariantCulture); break;
                case "NAXIS2": height = int.Parse(value, CultureInfo.InvariantCulture); break;
                case "BZERO": bzero = double.Parse(value, CultureInfo.InvariantCulture); break;
                case "BSCALE": bscale = double.Parse(value, CultureInfo.InvariantCulture); break;
            }
        }
        if (bitpix != 16 || width <= 0 || height <= 0) throw new InvalidDataException("Not a 16-bit 2-D FITS image");
        int data = (offset / 2880 + 1) * 2880;
        var pixels = new double[width * height];
        for (int i = 0; i < pixels.Length; i++)
            pixels[i] = bzero + bscale * (short)((bytes[data + 2 * i] << 8) | bytes[data + 2 * i + 1]);
        return pixels;
    }
}
