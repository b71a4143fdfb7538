/// <summary>
/// Resamples an image by a factor using the nearest source pixel.
/// </summary>
internal sealed class ImageScaler : IScaler {
	public Bitmap Scale(Bitmap originalImage, double factor) {
		// The output size is the source size times the factor, truncated, with a floor of 1, so a
		// tiny factor still gives at least one pixel.
		var width = System.Math.Max((int)(originalImage.aeae() * factor), 1);
		var height = System.Math.Max((int)(originalImage.aeab() * factor), 1);
		
		Bitmap newImage = new Bitmap(width, height, originalImage.adzz(), originalImage.aead());
		for (int y = 0; y < height; y++) {
			for (int x = 0; x < width; x++) {
				// With a factor of 2, target pixels 0 and 1 both read source pixel 0.
				int origX = (int)(x / factor);
				int origY = (int)(y / factor);
				newImage.adzz(x, y, originalImage.aeab(origX, origY));
			}
		}
		
		return newImage;
	}
}
