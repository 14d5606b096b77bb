/*
 * Turns the XML text of an XML-RPC reply into plain lines for the ping log.
 */
using System.Text;
using System.Xml;

namespace Pinger.Items.Xml
{
    /// <summary>
    /// ping送信先からの XML-RPC の返答を読む
    /// </summary>
    public class PingResultParse
    {
        /// <summary>
        /// 返答の struct の各 member を「名前 : 値」の行にする。fault の返答は先頭に fault の行が付く。
        /// struct が無ければ返答の値をそのまま返す。
        /// </summary>
        public string ReadResult(string xml)
        {
            XmlDocument doc = new XmlDocument();
            // LoadXml throws on a reply that is not well-formed XML, and SendPing.Post catches
            // that and logs it.
            doc.LoadXml(xml);
            StringBuilder sb = new StringBuilder();
            if (doc.SelectSingleNode("/methodResponse/fault") != null)
            {
                sb.Append("fault\r\n");
            }
            // The //member path finds members at any depth and in document order, so the members
            // of nested structs come out as lines too.
            XmlNodeList members = doc.SelectNodes("//member");
            foreach (XmlNode member in members)
            {
                // InnerText drops inner type tags: for example <value><int>4</int></value> gives
                // "4".
                sb.Append(member["name"].InnerText.Trim() + " : " + member["value"].InnerText.Trim() + "\r\n");
            }
            if (members.Count == 0)
            {
                // When there is no struct, a reply such as
                // <params><param><value><string>OK</string></value></param></params> gives the
                // single line "OK".
                sb.Append(doc.DocumentElement.InnerText.Trim() + "\r\n");
            }
            return sb.ToString();
        }
    }
}
