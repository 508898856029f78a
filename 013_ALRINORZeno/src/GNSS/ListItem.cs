/*
 * Pairs an arbitrary value with the text shown for it in a list. ToString returns that text, and
 * the two static properties give the names of the Value and DisplayText properties as strings for
 * binding by member name. Equality needs matching display text plus either two null values or two
 * non-null values with equal hash codes.
 */
namespace ALRINOR.Zeno.GNSS
{
    internal struct ListItem
    {
        #region mandatories
        private object m_objValue;
        private string m_strDisplayText;

        #endregion
        public ListItem(object objValue, string strDisplayText)
        {
            m_objValue = objValue;
            m_strDisplayText = strDisplayText;
        }
        public object Value
        {
            get { return m_objValue; }
            set { m_objValue = value; }
        }
        public string DisplayText
        {
            get { return m_strDisplayText; }
            set { m_strDisplayText = value; }
        }
        public static string ValueMemberName
        {
            get { return "Value"; }
        }
        public static string DisplayMemberName
        {
            get { return "DisplayText"; }
        }
        public override string ToString()
        {
            return m_strDisplayText;
        }
        public override int GetHashCode()
        {
            return base.GetHashCode();
        }
        public override bool Equals(object obj)
        {
            // Null or any object that is not a ListItem is never equal.
            if (!(obj is ListItem))
            {
                return false;
            }
            else
            {
                ListItem item = (ListItem)obj;
                // Two null values count as equal when the display texts also match.
                if(this.Value == null && item.Value==null && this.DisplayText == item.DisplayText)
                {
                    return true;
                }
                // Non-null values are compared by hash code rather than by Equals; a null value
                // against a non-null one matches neither branch and yields false.
                if (this.Value != null && item.Value != null && this.Value.GetHashCode() == item.Value.GetHashCode() && this.DisplayText == item.DisplayText)
                {
                    return true;
                }
            }
            return false;
        }
    }

}
