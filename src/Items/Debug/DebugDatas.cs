/*
 * Holds the rows of the debug window in two collections: a BindingList that the window binds to,
 * and a dictionary keyed by item Name that points at the same objects. Insert marshals onto the
 * main window's dispatcher and either updates the existing row or adds a new one. Remove drops a
 * row by Name from both collections.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

using Pinger.APP;
namespace Pinger.Items.Debug
{
    //デバッグデータ一覧
    public class DebugDatas
    {
        /// <summary>
        /// 値の挿入
        /// </summary>
        public void Insert(DebugListItem item)
        {
            try
            {
                //デリゲートでスレッドから代理してもらうのが理由らしい
                //これがなければ異常終了してしまったと思う
                MainWindow.CurretWindow.Dispatcher.Invoke(new Action(() =>
                {
                    //すでに同じパスが存在していた場合は
                    //同じインデックスの場所へ上書きする
                    if (this.dic.ContainsKey(item.Name))
                    {
                        this.dic[item.Name].Name1 = item.Name1;
                        this.dic[item.Name].Name2 = item.Name2;
                        this.dic[item.Name].Name3 = item.Name3;
                        this.dic[item.Name].Name4 = item.Name4;
                        this.dic[item.Name].Name5 = item.Name5;
                        this.dic[item.Name].Name6 = item.Name6;
                        this.dic[item.Name].Name7 = item.Name7;
                        this.dic[item.Name].Name8 = item.Name8;
                        this.dic[item.Name].Param1 = item.Param1;
                        this.dic[item.Name].Param2 = item.Param2;
                        this.dic[item.Name].Param3 = item.Param3;
                        this.dic[item.Name].Param4 = item.Param4;
                        this.dic[item.Name].Param5 = item.Param5;
                        this.dic[item.Name].Param6 = item.Param6;
                        this.dic[item.Name].Param7 = item.Param7;
                        this.dic[item.Name].Param8 = item.Param8;
                    }
                    else
                    {
                        //デバッグウィンドウに表示するテーブル用
                        this.debuglist.Add(item);
                        //表示するテーブルに対応するマップ
                        this.dic.Add(item.Name, item);
                    }
                }));
            }
            catch (Exception) { }
        }

        /// <summary>
        /// 値の削除
        /// </summary>
        public void Remove(DebugListItem item)
        {
            // The lookup removes the stored instance rather than the argument, so any item with
            // the same Name removes the row; an unknown Name does nothing.
            if(this.dic.ContainsKey(item.Name) )
            {
                this.debuglist.Remove(this.dic[item.Name]);
                this.dic.Remove(item.Name);
            }
        }


        /// <summary>
        /// デバッグウィンドウリスト
        /// </summary>
        public BindingList<DebugListItem> debuglist = new 
            BindingList<DebugListItem>();

        /// <summary>
        /// デバッグウィンドウリストリストへのマップ
        /// </summary>
        private Dictionary<String, DebugListItem> dic = new
            Dictionary<String, DebugListItem>();

    }
}
