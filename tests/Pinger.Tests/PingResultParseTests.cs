/*
 * Tests that ReadResult turns a success reply and a fault reply into "name : value" lines. Each
 * line ends with CRLF, and a fault reply also gets a leading fault line.
 */
using Pinger.Items.Xml;
using Xunit;

namespace Pinger.Tests
{
    public class PingResultParseTests
    {
        [Fact]
        public void ReadsSuccessReplyMembers()
        {
            string reply = "<?xml version=\"1.0\"?><methodResponse><params><param><value><struct>"
                + "<member><name>flerror</name><value><boolean>0</boolean></value></member>"
                + "<member><name>message</name><value>Thanks for the ping.</value></member>"
                + "</struct></value></param></params></methodResponse>";
            // The inner <boolean> tag is dropped, so the value comes out as its text "0".
            Assert.Equal("flerror : 0\r\nmessage : Thanks for the ping.\r\n", new PingResultParse().ReadResult(reply));
        }

        [Fact]
        public void MarksFaultReply()
        {
            string reply = "<?xml version=\"1.0\"?><methodResponse><fault><value><struct>"
                + "<member><name>faultCode</name><value><int>4</int></value></member>"
                + "<member><name>faultString</name><value><string>Too many parameters.</string></value></member>"
                + "</struct></value></fault></methodResponse>";
            // The fault line comes first, followed by the fault struct's members in document
            // order.
            Assert.Equal("fault\r\nfaultCode : 4\r\nfaultString : Too many parameters.\r\n", new PingResultParse().ReadResult(reply));
        }
    }
}
