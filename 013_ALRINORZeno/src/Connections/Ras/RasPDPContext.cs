/*
 * Holds an access point name and a context id (default 1) and turns them into modem command text:
 * a dial string and a +CGDCONT context definition, both built from the same id.
 */
using System;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace ALRINOR.Zeno.Connections.Ras
{
	/// <summary>
	/// Summary description for RasPDPContext.
	/// </summary>
	[Serializable]
	[XmlType(TypeName="RasPDPContext", Namespace="ALRINOR.Connections.RAS")]
	class RasPDPContext
	{
		[XmlElement(ElementName="AccessPointName")]
		string _APN;
				
		[XmlElement(ElementName="ContextId")]
		int _CID = 1;		


		public RasPDPContext()
		{
			_APN = "";
		}

		public RasPDPContext(string apn)
		{			
			_APN = apn;
		}

        internal RasPDPContext(int cid, string apn)
            : this(apn)
		{
			_CID = cid;
		}

		public string APN
		{
			get { return _APN; }
		}
		
		public string GetDialingString()
		{
			return string.Format("*99***{0}#", _CID.ToString());
		}
		
		public string GetDialModifierString()
		{
			// With id 1 and APN "web" this gives +CGDCONT=1,"IP","web", and GetDialingString gives
			// *99***1#.
			return string.Format("+CGDCONT={0},\"IP\",\"{1}\"", _CID.ToString(), _APN);
		}
	}
}
