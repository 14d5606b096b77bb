// Stand-in for the skmFeedFormatters library, which no package registry serves. It holds only
// what UrlItem.rss1read calls: it reads an RSS 1.0 (RDF) feed into a SyndicationFeed with the
// channel's title and link, and each item's title, link, description, dc:date and rdf:about id.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.ServiceModel.Syndication;
using System.Xml;
using System.Xml.Linq;

namespace skmFeedFormatters
{
    public class Rss10FeedFormatter
    {
        private const string Rdf = "http://www.w3.org/1999/02/22-rdf-syntax-ns#";
        private const string Rss = "http://purl.org/rss/1.0/";
        private const string Dc = "http://purl.org/dc/elements/1.1/";

        public SyndicationFeed Feed { get; private set; }

        public void ReadFrom(XmlReader reader)
        {
            XElement root = XElement.Load(reader);
            XElement channel = root.Element(XName.Get("channel", Rss));
            if (root.Name != XName.Get("RDF", Rdf) || channel == null)
            {
                throw new XmlException("Not an RSS 1.0 feed: " + root.Name);
            }

            SyndicationFeed feed = new SyndicationFeed();
            feed.Title = new TextSyndicationContent((string)channel.Element(XName.Get("title", Rss)) ?? "");
            AddLink(feed.Links, channel);

            List<SyndicationItem> items = new List<SyndicationItem>();
            foreach (XElement node in root.Elements(XName.Get("item", Rss)))
            {
                SyndicationItem item = new SyndicationItem();
                item.Id = (string)node.Attribute(XName.Get("about", Rdf));
                string title = (string)node.Element(XName.Get("title", Rss));
                if (title != null)
                {
                    item.Title = new TextSyndicationContent(title);
                }
                string description = (string)node.Element(XName.Get("description", Rss));
                if (description != null)
                {
                    item.Summary = new TextSyndicationContent(description);
                }
                string date = (string)node.Element(XName.Get("date", Dc));
                if (date != null)
                {
                    item.PublishDate = DateTimeOffset.Parse(date, CultureInfo.InvariantCulture);
                }
                AddLink(item.Links, node);
                items.Add(item);
            }
            feed.Items = items;
            this.Feed = feed;
        }

        private static void AddLink(Collection<SyndicationLink> links, XElement node)
        {
            string link = (string)node.Element(XName.Get("link", Rss));
            if (link != null)
            {
                links.Add(SyndicationLink.CreateAlternateLink(new Uri(link.Trim())));
            }
        }
    }
}
