/*
 * Declares a contract that turns a byte buffer into hash bytes.
 */
namespace TORVATRA.Cryptography
{
	public interface IHash
	{
		byte[] ComputeHash( byte[] buffer );
	}
}
