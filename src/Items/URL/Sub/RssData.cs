/*
 * Protobuf-net contract for one RSS entry: its date, text, title, link and id. The `ProtoMember`
 * numbers are the field tags in the stored data, so changing them stops existing data from loading
 * correctly.
 */
using System;
using ProtoBuf;

namespace Pinger.Items.URL.Sub
{
    [ProtoContractAttribute]
    public class RssData
    {
        // 更新日時
        [ProtoMember(1)]
        public DateTime publishdate { get; set; }
        // テキスト
        [ProtoMember(2)]
        public string Text { get; set; }
        // タイトル
        [ProtoMember(3)]
        public string Title { get; set; }
        // リンク
        [ProtoMember(4)]
        public string link { get; set; }
        // rss id
        [ProtoMember(5)]
        public string id { get; set; } 
    }
}
