using System;
using System.Reflection;

using ProductType = ALRINOR.Zeno.ProductType;

namespace ALRINOR.Zeno
{
    class Product
    {
        private static Product[]        m_Info;

        static Product()
        {
            m_Info = new Product[]
            {
                new Product("Zeno Field",       "3.11", new DateTime(2012, 04, 30)),
                new Product("Zeno Connect",     "1.31", new DateTime(2012, 04, 30)),
            };

            System.Version ver = Assembly.GetExecutingAssembly().GetName().Version;
            for (int n = 0; n < m_Info.Length; n++)
            {
                m_Info[n].m_strVersion += string.Format(".{0}.{1}", ver.Build, ver.Revision);
            }
        }

        private Product(string strName, string strVersion, DateTime dtReleaseDate)
        {
            m_strName = strName;
            m_strVersion = strVersion;
            m_dtReleaseDate = dtReleaseDate;
        }

        public string Name
        {
            get { return m_strName; }
        }

        public string Version
        {
            get { return m_strVersion; }
        }

        public DateTime ReleaseDate
        {
            get { return m_dtReleaseDate; }
        }

        public static Product Info(ProductType eAppType)
        {
            // Enum values are 1-based: value 1 selects the first entry, and any value outside 1 to
            // 2 throws IndexOutOfRangeException.
            return m_Info[(int)eAppType - 1];
        }

        private string          m_strName;
        private string          m_strVersion;
        private DateTime        m_dtReleaseDate;
    }
}
