namespace Meltazo.Net
{
	public partial class NoisyStream
	{
		/// <summary>
		/// Flips each bit of buffer[offset .. offset + count) with the probability of bit error.
		/// </summary>
		private void AddNoise(byte[] buffer, int offset, int count)
		{
			if (m_probability <= 0)
				return;

			for (int i = offset; i < offset + count; i++)
			{
				for (int bit = 0; bit < 8; bit++)
				{
					if (m_random.NextDouble() < m_probability)
						buffer[i] ^= (byte)(1 << bit);
				}
			}
		}
	}
}
