namespace WebClassLib
{
    public static class EncryptionString
    {
        /// <summary>
        /// Appends the NMEA checksum "*HH": the XOR of the characters, from the first one when
        /// withFirstChar is set, else from the one after it (the leading '$').
        /// </summary>
        public static string GetXOR(string data, bool withFirstChar)
        {
            int sum = 0;
            for (int i = withFirstChar ? 0 : 1; i < data.Length; i++)
            {
                sum ^= data[i];
            }
            return data + "*" + sum.ToString("X2");
        }
    }
}
