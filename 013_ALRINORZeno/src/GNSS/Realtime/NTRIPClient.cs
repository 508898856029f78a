/*
 * Fetches an NTRIP caster's source table with one plain-text HTTP/1.0 request over TCP and returns
 * the mount point names it lists. The constructor only stores the address, port and login. Each
 * GetMountpoints call opens and closes its own connection, so no connection state is kept between
 * calls.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Sockets;
using System.Text;

namespace ALRINOR.Zeno.GNSS.Realtime
{
    /// <summary>Asks an NTRIP caster for its source table and lists the mount points (STR lines).</summary>
    internal class NTRIPClient
    {
        private readonly string m_strAddress;
        private readonly int m_nPort;
        private readonly string m_strUser;
        private readonly string m_strPassword;

        public NTRIPClient(string strAddress, int nPort, string strUser, string strPassword)
        {
            m_strAddress = strAddress;
            m_nPort = nPort;
            m_strUser = strUser;
            m_strPassword = strPassword;
        }

        /// <summary>
        /// Names come back in the caster's order, and a table with no STR lines gives an empty
        /// array. Connect, timeout and read failures propagate as exceptions.
        /// </summary>
        public string[] GetMountpoints()
        {
            List<string> lst = new List<string>();
            using (TcpClient client = new TcpClient())
            {
                // After ten seconds without data a read throws instead of blocking, so a silent
                // caster can't hang the caller.
                client.ReceiveTimeout = 10000;
                client.Connect(m_strAddress, m_nPort);
                NetworkStream stream = client.GetStream();
                string strRequest = "GET / HTTP/1.0\r\nUser-Agent: NTRIP ZenoGNSS/1.0\r\n";
                // A null password concatenates as empty, e.g. user "u" with no password sends the
                // encoding of "u:".
                if (!string.IsNullOrEmpty(m_strUser))
                    strRequest += "Authorization: Basic " + Convert.ToBase64String(Encoding.ASCII.GetBytes(m_strUser + ":" + m_strPassword)) + "\r\n";
                // The extra CRLF is the blank line that ends the headers; the caster waits for it
                // before answering.
                byte[] arr = Encoding.ASCII.GetBytes(strRequest + "\r\n");
                stream.Write(arr, 0, arr.Length);
                StreamReader reader = new StreamReader(stream, Encoding.ASCII);
                string strLine = reader.ReadLine();
                // A closed stream or any other first line throws, with that line in the message.
                if (strLine == null || !strLine.StartsWith("SOURCETABLE 200")) throw new Exception("No source table: " + strLine);
                while ((strLine = reader.ReadLine()) != null && !strLine.StartsWith("ENDSOURCETABLE"))
                {
                    // Only STR records count; the mount point is the second field, e.g.
                    // "STR;MP1;..." adds "MP1", and empty names are skipped.
                    if (!strLine.StartsWith("STR;")) continue;
                    string[] arrFields = strLine.Split(';');
                    if (arrFields.Length > 1 && arrFields[1] != "") lst.Add(arrFields[1]);
                }
            }
            return lst.ToArray();
        }
    }
}
