using System;

namespace ProjectSpecPrint
{
	/// <summary>
	/// Maps zoom factors (1 = 100%) to zoom-slider positions and back. When 100% lies inside the
	/// zoom range it sits at the middle of the slider, and each half is linear, so zooming out
	/// and zooming in get half of the slider each; otherwise the whole range is linear.
	/// </summary>
	public class ZoomSliderScale
	{
		readonly double _minZoom, _maxZoom;
		readonly int _sliderMin, _sliderMax;
		readonly bool _centered;

		public ZoomSliderScale(float minZoom, double maxZoom, int sliderMin, int sliderMax)
		{
			_minZoom = Math.Min(minZoom, maxZoom);
			_maxZoom = Math.Max(minZoom, maxZoom);
			_sliderMin = Math.Min(sliderMin, sliderMax);
			_sliderMax = Math.Max(sliderMin, sliderMax);
			_centered = _minZoom < 1 && _maxZoom > 1;
		}

		double SliderMiddle
		{
			get { return (_sliderMin + _sliderMax) / 2.0; }
		}

		/// <summary>
		/// Slider position of a zoom factor (clamped to the zoom range).
		/// </summary>
		public int SliderValue(float zoom)
		{
			double z = Math.Max(_minZoom, Math.Min(_maxZoom, zoom));
			double v;
			if (_maxZoom == _minZoom)
				v = _sliderMin;
			else if (!_centered)
				v = _sliderMin + (z - _minZoom) / (_maxZoom - _minZoom) * (_sliderMax - _sliderMin);
			else if (z <= 1)
				v = _sliderMin + (z - _minZoom) / (1 - _minZoom) * (SliderMiddle - _sliderMin);
			else
				v = SliderMiddle + (z - 1) / (_maxZoom - 1) * (_sliderMax - SliderMiddle);
			return (int)Math.Round(v);
		}

		/// <summary>
		/// Zoom factor of a slider position (clamped to the slider range); the inverse of
		/// SliderValue.
		/// </summary>
		public float ZoomValue(int sliderValue)
		{
			double s = Math.Max(_sliderMin, Math.Min(_sliderMax, sliderValue));
			double z;
			if (_sliderMax == _sliderMin)
				z = _minZoom;
			else if (!_centered)
				z = _minZoom + (s - _sliderMin) / (_sliderMax - _sliderMin) * (_maxZoom - _minZoom);
			else if (s <= SliderMiddle)
				z = _minZoom + (s - _sliderMin) / (SliderMiddle - _sliderMin) * (1 - _minZoom);
			else
				z = 1 + (s - SliderMiddle) / (_sliderMax - SliderMiddle) * (_maxZoom - 1);
			return (float)z;
		}
	}
}
