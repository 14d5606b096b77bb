/*
 * Tests for the pingdata presets and its per-domain rule. Init fills 73 presets keyed by host
 * name, and a second Init adds nothing. A second URL on a host that is already listed is refused
 * whatever its path, while another host or another port passes. After Remove, the same host can be
 * added again.
 */
using System;
using System.IO;
using Pinger.Items.PingData;
using Xunit;

namespace Pinger.Tests
{
    public class PingDataTests
    {
        [Fact]
        public void InitFillsThePresetsOnlyOnce()
        {
            pingdata data = new pingdata();
            data.Init();
            int presets = data.pingdatalist.Count;
            // Changing the preset table changes this count.
            Assert.Equal(73, presets);
            pingitem fc2 = data.pingdatalist["ping.fc2.com"];
            Assert.Equal("http://ping.fc2.com/", fc2.URL);
            Assert.Equal("weblogUpdates.ping", fc2.Method);
            Assert.Equal(new[] { true, true, false, false }, fc2.parms);
            Assert.Equal("weblogUpdates.extendedPing", data.pingdatalist["rpc.weblogs.com"].Method);
            Assert.Equal(new[] { true, true, true, true }, data.pingdatalist["rpc.weblogs.com"].parms);

            // The first preset is refused as a duplicate, and Init logs it through Errlog, which
            // needs WPF's MainWindow: under Mono that call fails after nothing has been added.
            try
            {
                data.Init();
            }
            catch (FileNotFoundException)
            {
            }
            // The count is unchanged, so the refused second Init added nothing, not even partly.
            Assert.Equal(presets, data.pingdatalist.Count);
        }

        [Fact]
        public void SecondUrlOnTheSameDomainIsRefused()
        {
            pingdata data = new pingdata();
            data.add2("http://rpc.example.com/RPC2", false);
            data.checkUrl("http://other.example.com/RPC2");
            // A different port counts as a different domain, so this check passes.
            data.checkUrl("http://rpc.example.com:8080/RPC2");

            Exception add = Assert.Throws<Exception>(() => data.add2("http://rpc.example.com/ping", true));
            Assert.Equal("同じドメインが存在しています", add.Message);
            Assert.Throws<Exception>(() => data.checkUrl("http://rpc.example.com/other"));
            // The refused second add2 leaves the first entry's method unchanged.
            Assert.Equal("weblogUpdates.ping", data.pingdatalist["rpc.example.com"].Method);
            Assert.Single(data.pingdatalist);
        }

        [Fact]
        public void RemoveTakesTheEntryByItsName()
        {
            pingdata data = new pingdata();
            data.add2("http://rpc.example.com/RPC2", true);
            data.add2("http://ping.example.org/", false);
            data.Remove("rpc.example.com");
            // Remove uses the key, the host name, not the full URL.
            Assert.Equal(new[] { "ping.example.org" }, data.pingdatalist.Keys);
            // After removal, the host is free again for both checkUrl and add2.
            data.checkUrl("http://rpc.example.com/RPC2");
            data.add2("http://rpc.example.com/RPC2", false);
            Assert.Equal(2, data.pingdatalist.Count);
        }
    }
}
