/*
 * XORs each character of a string with the key character at the same index modulo the key length,
 * keeping only the low byte of each result.
 */
namespace AzureLogin
{
    public class CipherHelper
    {
        private readonly static char[] key = { 'K', 'E', 'Y', 'X', 'X' };
        public static byte[] Encrypt(string input)
        {
            var inputArray = input.ToCharArray();
            var outputArray = new byte[inputArray.Length];

            for (var x = 0; x < inputArray.Length; x++)
                outputArray[x] = (byte)(inputArray[x] ^ key[x % key.Length]);

            return outputArray;
        }
    }
}
