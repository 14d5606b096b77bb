/*
 * Once registered with the shared timer, keeps the saved settings in line with the ping and URL
 * controls shown in the main window. On each tick `Proc` either runs a save that was asked for
 * through `saveflg`, or compares the window's controls with the lists in the settings. If they
 * differ, it rebuilds both lists from the controls in their on-screen order and saves. `Start`
 * must run before any ticks arrive, and `End` removes the same `Proc` delegate.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using Pinger.APP;
using Pinger.Controls;

namespace Pinger.Process.Setting
{
    public class SettingWatch
    {
        public void Start()
        {
            ////////////////////////////////////////////////
			// タイマースタート
			try
			{
                // Registers `Proc` with an interval value of 60000. Errors go to the error log
                // instead of stopping the caller.
                Utility.obj.timer.Rgst(Proc, 60000);
			}
            catch (Exception e)
            {
                // デバッグ情報
                Pinger.APP.Proc.obj.errlog.WriteErrorLog(e.Message);
            }
            ////////////////////////////////////////////////
        }
        public void End()
        {
            try
			{
                // Removes the same method group that `Start` registered.
                Utility.obj.timer.Remove(Proc);
			}
            catch (Exception e)
			{
                // デバッグ情報
                Pinger.APP.Proc.obj.errlog.WriteErrorLog(e.Message);
			}
        }

        /// <summary>
        /// Set from outside to ask for a save on the next tick, without any comparison.
        /// </summary>
        public bool saveflg = false;
        public void Proc()
        {
            try
            {
                // A requested save uses up the whole tick, so the comparison waits until the next
                // one.
                if (saveflg == true)
                {
                    Static.obj.Save();
                    saveflg = false;
                    return;
                }

                if (MainWindow.CurretWindow != null)
                {
                    bool chg = false;
                    // A different count is enough to mark a change, and it also keeps the index
                    // loops below within range of both collections.
                    if (MainWindow.CurretWindow.st_ping.Children.Count != Static.obj.Settng.pings.Count ||
                        MainWindow.CurretWindow.st_urls.Children.Count != Static.obj.Settng.urls.Count)
                    {
                        chg = true;
                    }

                    if(!chg)
                    {
                        var pingctrls = MainWindow.CurretWindow.st_ping.Children;
                        List <Net.SendPing> sp = Static.obj.Settng.pings;
                        for (int i = 0; i < sp.Count; i++)
                        {
                            // The cast assumes every child is a `PingCtrl`. Any other child type
                            // throws and the tick ends in the catch block.
                            var pc = (Controls.PingCtrl)pingctrls[i];
                            // Compares each control's ping with the settings entry at the same
                            // index using `!=`, so a change in order also counts as a change.
                            if (pc.ping != sp[i])
                            {
                                chg = true;
                                break;
                            }
                        }
                    }

                    if (!chg)
                    {
                        var urlctrls = MainWindow.CurretWindow.st_urls.Children;
                        List<Items.URL.UrlItem> ui = Static.obj.Settng.urls;
                        for (int i = 0; i < ui.Count; i++)
                        {
                            var uc = (Controls.UrlCtrl)urlctrls[i];
                            if (uc.Urlitem != ui[i])
                            {
                                chg = true;
                                break;
                            }
                        }
                    }

                    // The controls are the source of truth: both lists are rebuilt from them and
                    // replace the settings lists, even when only one side differed.
                    if (chg)
                    {
                        // 変更があったので更新して保存
                        List<Items.URL.UrlItem> u = new List<Items.URL.UrlItem>();
                        // URL作成
                        foreach (UrlCtrl cl in MainWindow.CurretWindow.st_urls.Children)
                        {
                            u.Add(cl.Urlitem);
                        }
                        List<Net.SendPing> ping = new List<Net.SendPing>();
                        foreach (PingCtrl p in MainWindow.CurretWindow.st_ping.Children)
                        {
                            ping.Add(p.ping);
                        }
                        // 再設定
                        Static.obj.Settng.urls = u;
                        Static.obj.Settng.pings = ping;
                        // 保存
                        Static.obj.Save();
                    }
                }
            }
            catch (Exception e)
            {
                // デバッグ情報
                Pinger.APP.Proc.obj.errlog.WriteErrorLog(e.Message);
            }
        }
    }
}
