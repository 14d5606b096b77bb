/*
 * Application settings serialized with protobuf-net: window state, tray flag, sizes, two intervals
 * and startup. Both interval getters turn a negative stored value into zero. Init first shows a
 * modal setup window, then fills in defaults.
 */
using System;
using ProtoBuf;
using Pinger.Windows.Initialize;
using System.Windows;

namespace Pinger.Items.Setting
{
    [ProtoContract]
    public class AppSetting
    {
        //ウィンドウ状態
        [ProtoMember(1)]
        public Int32 WindowState { get; set; }
        //タスクトレイ
        [ProtoMember(2)]
        public Boolean TaskIn { get; set; }
        //サイズ変更状態
        [ProtoMember(3)]
        public Double[] Sizes { get; set; }
        //監視間隔グローバル
        [ProtoMember(4)]
        private Int32 globalinterval;
        /// <summary>
        /// Used as minutes by UrlCtrl. The getter clamps and stores, so a saved -3 reads back, and
        /// stays, as 0.
        /// </summary>
        public Int32 GlobalInterval
        {
            set
            {
                this.globalinterval = value;
            }
            get
            {
                if (this.globalinterval < 0)
                {
                    this.globalinterval = 0;
                }
                return this.globalinterval;
            }
        }
        /// <summary>
        /// Tags 6 and 5 are out of declaration order. The tag numbers, not the order, identify
        /// fields in saved data, so renumbering would break existing files.
        /// </summary>
        [ProtoMember(6)]
        private Int32 rsschkinterval;
        [ProtoMember(5)]
        public Boolean Startup { get; set; }
        /// <summary>
        /// Minutes between retries after a failed or unchanged RSS check in UrlCtrl; clamped like
        /// GlobalInterval.
        /// </summary>
        public Int32 RssCheckInterval
        {
            set
            {
                this.rsschkinterval = value;
            }
            get
            {
                if (this.rsschkinterval < 0)
                {
                    this.rsschkinterval = 0;
                }
                return this.rsschkinterval;
            }
        }

        public void Init()
        {
            InitializeWindow initwin = new InitializeWindow();
            initwin.ShowDialog();
            // ShowDialog blocks, so these defaults are set only after the setup window closes.
            this.WindowState = 1;
            this.TaskIn = true;
            this.GlobalInterval = 60;
            this.RssCheckInterval = 5;
            this.Startup = false;
        }
    }
}
