using System;
using System.Drawing;

namespace SmartRss.PodCast
{
	/// <summary>
	/// A colour in hue / luminosity / saturation, made darker or lighter by moving its luminosity.
	/// </summary>
	public class HLSColor
	{
		private float _hue;
		private float _lum;
		private float _sat;

		public HLSColor(Color c)
		{
			_hue = c.GetHue();
			_lum = c.GetBrightness();
			_sat = c.GetSaturation();
		}

		/// <summary>
		/// Luminosity lowered by the fraction p of itself.
		/// </summary>
		public Color Darker(float p)
		{
			return ToColor(_lum * (1 - p));
		}

		/// <summary>
		/// Luminosity raised by the fraction p of what is left to white.
		/// </summary>
		public Color Lighter(float p)
		{
			return ToColor(_lum + (1 - _lum) * p);
		}

		private Color ToColor(float l)
		{
			float q = l < 0.5f ? l * (1 + _sat) : l + _sat - l * _sat;
			float p = 2 * l - q;
			float h = _hue / 360f;
			return Color.FromArgb(Channel(p, q, h + 1f / 3), Channel(p, q, h), Channel(p, q, h - 1f / 3));
		}

		private static int Channel(float p, float q, float t)
		{
			if (t < 0) t += 1;
			if (t > 1) t -= 1;
			float v;
			if (t < 1f / 6) v = p + (q - p) * 6 * t;
			else if (t < 0.5f) v = q;
			else if (t < 2f / 3) v = p + (q - p) * (2f / 3 - t) * 6;
			else v = p;
			return Math.Max(0, Math.Min(255, (int)Math.Round(v * 255)));
		}
	}
}
