/*
 * Holds one GNSS fix: longitude, latitude, height, time, solution type, dilution-of-precision
 * values and per-axis standard deviations. It can be filled from an NMEA GGA message, a GSA
 * message, another instance or the setters. A GGA-built instance carries position, time, HDOP and
 * a solution type, while a GSA message supplies only HDOP, PDOP and VDOP, so the two can be merged
 * by building from GGA and then calling SetDOPValues with the GSA message. The 2D and 3D standard
 * deviations are computed on each read from the stored per-axis values, so nothing is cached.
 */
using System;
using ALRINOR.Zeno.CoordinateSystem;
using ALRINOR.Zeno.GNSS.NMEA;

namespace ALRINOR.Zeno.GNSS
{
	internal class GNSSPosition : System.ICloneable, IGNSSPosition, IGNSSPositionDOP, IGNSSPositionQuality	
	{
		System.DateTime m_dtPositionTime;

		GNSSSolutionType	m_ePositionType;

		/// <summary>
		/// Numeric fields start as NaN so a value no source filled stays distinct from a real zero;
		/// NaN also carries through the derived standard deviations.
		/// </summary>
		double m_dLongitude = double.NaN;
		double m_dLatitude = double.NaN;
		double m_dHeight = double.NaN;

		//accuracies
		double	m_dHDOP = double.NaN;
		double	m_dPDOP = double.NaN;
		double	m_dVDOP = double.NaN;
		double	m_dGDOP = double.NaN;
		double	m_dTDOP = double.NaN;

		double	m_dStdDevLongitude = double.NaN;
		double	m_dStdDevLatitude = double.NaN;
		double	m_dStdDevHeight = double.NaN;

		public GNSSPosition()
		{			
		}

		/// <summary>
		/// Copies every field one by one; all are value types, so the copy shares no state with
		/// otherPos, which must not be null.
		/// </summary>
		public GNSSPosition(GNSSPosition otherPos)
		{
			m_dLongitude = otherPos.m_dLongitude;
			m_dLatitude = otherPos.m_dLatitude;
			m_dHeight = otherPos.m_dHeight;

			m_dtPositionTime = otherPos.m_dtPositionTime;
			m_ePositionType = otherPos.m_ePositionType;

			//accuracies
			m_dHDOP = otherPos.m_dHDOP;
			m_dPDOP = otherPos.m_dPDOP;
			m_dVDOP = otherPos.m_dVDOP;
			m_dGDOP = otherPos.m_dGDOP;
			m_dTDOP = otherPos.m_dTDOP;

			m_dStdDevLongitude = otherPos.m_dStdDevLongitude;
			m_dStdDevLatitude = otherPos.m_dStdDevLatitude;
			m_dStdDevHeight = otherPos.m_dStdDevHeight;
		}

		/// <summary>
		/// PDOP, VDOP, GDOP, TDOP and the standard deviations are not set here and stay NaN.
		/// </summary>
		public GNSSPosition(IGGAMessage ggaMsg)
		{
			m_dLongitude = ggaMsg.Longitude;
			m_dLatitude = ggaMsg.Latitude;
			m_dHeight = ggaMsg.Height;
			m_dtPositionTime = ggaMsg.PositionTime;
			// Unknown remains for any solution type the switch below does not list.
			m_ePositionType = GNSSSolutionType.Unknown;
			m_dHDOP = ggaMsg.HDOP;
			switch (ggaMsg.PositionSolution)
			{
				// RTK float and WAAS fixes both map to RealTimeCode, RTK fixed and precise fixes
				// map to RealTimePhaseFixed, and a plain GPS fix maps to Navigated.
				case NMEAPosSolutionType.RTKFloatingSolution:
				case NMEAPosSolutionType.WAASSolution:
					m_ePositionType = GNSSSolutionType.RealTimeCode;
					break;
				case NMEAPosSolutionType.RTKFixedSolution:
				case NMEAPosSolutionType.PrecisePositionFix:
					m_ePositionType = GNSSSolutionType.RealTimePhaseFixed;
					break;

				case NMEAPosSolutionType.GPSFix:
					m_ePositionType = GNSSSolutionType.Navigated;
					break;
			}
		}

		/// <summary>
		/// Only the three DOP values are set; coordinates stay NaN, and time and type keep their
		/// default values.
		/// </summary>
		public GNSSPosition(IGSAMessage gsaMsg)
		{
			SetDOPValues(gsaMsg);
		}

		#region Sets accuracies from different sources
		/// <summary>
		/// GDOP and TDOP are left unchanged, because the GSA message supplies only these three.
		/// </summary>
		public void SetDOPValues(IGSAMessage gsaMsg)
		{
			m_dHDOP = gsaMsg.HDOP;
			m_dPDOP = gsaMsg.PDOP;
			m_dVDOP = gsaMsg.VDOP;
		}

		/// <summary>
		/// Argument order is H, V, T, P, G, which differs from the field declaration order; swapped
		/// arguments compile without any warning.
		/// </summary>
		public void SetDOPValues(double dHDOP, double dVDOP, double dTDOP, double dPDOP, double dGDOP)
		{
			m_dHDOP = dHDOP;
			m_dVDOP = dVDOP;
			m_dTDOP = dTDOP;
			m_dPDOP = dPDOP;
			m_dGDOP = dGDOP;
		}
		#endregion

		#region ICloneable Members
		/// <summary>
		/// Returns an independent copy through the copy constructor, typed as object as ICloneable
		/// requires.
		/// </summary>
		public object Clone()
		{
			return new GNSSPosition(this);
		}
		#endregion

		#region IGNSSPosition Members

		public double Longitude
		{
			get
			{
				return m_dLongitude;
			}
			set
			{
				m_dLongitude = value;
			}
		}

		public double Latitude
		{
			get
			{
				return m_dLatitude;
			}
			set
			{
				m_dLatitude = value;
			}
		}

		public double Height
		{
			get
			{
				return m_dHeight;
			}
			set
			{
				m_dHeight = value;
			}
		}

		public System.DateTime Time
		{
			get
			{
				return m_dtPositionTime;
			}
			set
			{
				m_dtPositionTime = value;
			}
		}

		public GNSSSolutionType Type
		{
			get
			{
				return m_ePositionType;
			}
			set
			{
				m_ePositionType = value;
			}
		}

		public void Project(ISpatialReference SpatialRef, IPoint Pt)
		{
			throw new Exception("Not yet implemented!");
		}
		#endregion

		#region IGNSSPositionDOP Members

		public double HDOP
		{
			get
			{
				return m_dHDOP;
			}
			set
			{
				m_dHDOP = value;
			}
		}

		public double PDOP
		{
			get
			{
				return m_dPDOP;
			}
			set
			{
				m_dPDOP = value;
			}
		}

		public double VDOP
		{
			get
			{
				return m_dVDOP;
			}
			set
			{
				m_dVDOP = value;
			}
		}

		public double GDOP
		{
			get
			{
				return m_dGDOP;
			}
			set
			{
				m_dGDOP = value;
			}
		}

		public double TDOP
		{
			get
			{
				return m_dTDOP;
			}
			set
			{
				m_dTDOP = value;
			}
		}

		#endregion

		#region IGNSSPositionQuality Members
		public double StdDevLongitude
		{
			get
			{
				return m_dStdDevLongitude;
			}
			set
			{
				m_dStdDevLongitude = value;
			}
		}

		public double StdDevLatitude
		{
			get
			{
				return m_dStdDevLatitude;
			}
			set
			{
				m_dStdDevLatitude = value;
			}
		}

		public double StdDevHeight
		{
			get
			{
				return m_dStdDevHeight;
			}
			set
			{
				m_dStdDevHeight = value;
			}
		}

		public double StdDevPos2D
		{
			get
			{
				// Combines the two horizontal deviations as a root sum of squares: 3 and 4 give 5,
				// and a NaN in either gives NaN.
				return System.Math.Sqrt(m_dStdDevLongitude * m_dStdDevLongitude + m_dStdDevLatitude * m_dStdDevLatitude);
			}
		}

		public double StdDevPos3D
		{
			get
			{
				// Reuses the 2D value and adds height in quadrature: a 2D value of 5 with a height
				// deviation of 12 gives 13.
				double r = StdDevPos2D;
				return System.Math.Sqrt(r*r + m_dStdDevHeight * m_dStdDevHeight);
			}
		}
		#endregion
	}
}
