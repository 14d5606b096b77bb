/*
 * Keeps the saved settings and ping presets as protobuf files in the program folder, reached
 * through the shared obj. Start loads each file into a fresh object, and on a first run it fills
 * defaults with Init and writes them out at once. End and Save write both objects back. Load and
 * Save catch every failure and send it to the error log instead of passing it on, so callers go on
 * with whatever data was read. Each read and each write is wrapped by the model's Before and After
 * hooks.
 */
using System;
using System.Collections.Generic;
using System.IO;
using ProtoBuf;
using Pinger.Items.PingData;
using Pinger.Items.Setting;
using Pinger.Items.URL;

namespace Pinger.APP
{
    /// <summary>
    /// 保存データ。Start でプログラムのフォルダから読み込み、Save と End で書き込む。
    /// ファイルが無い初回起動では各データの Init で初期値を作って保存する。
    /// </summary>
    public class Static : StaticInterface
    {
        /// <summary>
        /// 監視サイト、ping送信先、アプリ設定
        /// </summary>
        public SettingData Settng;
        /// <summary>
        /// ping送信先のプリセット
        /// </summary>
        public pingdata Pingdata;

        private const string SettingFile = "setting.dat";
        private const string PingdataFile = "pingdata.dat";

        public void Start()
        {
            this.Settng = Load<SettingData>(SettingFile);
            this.Pingdata = Load<pingdata>(PingdataFile);
        }
        public void End()
        {
            Save();
        }

        /// <summary>
        /// 保存
        /// </summary>
        public void Save()
        {
            try
            {
                // Both writes share one try, so if setting.dat fails, pingdata.dat is not written
                // in that call.
                Write(this.Settng, SettingFile);
                Write(this.Pingdata, PingdataFile);
            }
            catch (Exception ex)
            {
                Proc.obj.errlog.WriteErrorLog(ex.Message);
            }
        }

        /// <summary>
        /// 読み込み。ファイルが無ければ Init で初期化して保存する
        /// </summary>
        private T Load<T>(string file) where T : StrageModel, new()
        {
            // The object is created before the try, so Load never returns null: on a read error
            // the caller gets the default or partly merged object.
            T data = new T();
            try
            {
                data.BeforeLoad();
                string path = Path.Combine(Utility.obj.CurDir, file);
                if (File.Exists(path))
                {
                    using (FileStream fs = File.OpenRead(path))
                    {
                        // Merge fills the existing instance, so fields missing from the file keep
                        // their initializer values, such as the empty lists in SettingData.
                        Serializer.Merge(fs, data);
                    }
                }
                else
                {
                    //初回起動
                    data.Init();
                    // Writing the defaults right away means the next start finds the file and
                    // skips Init.
                    Write(data, file);
                }
                data.AfterLoad();
            }
            catch (Exception ex)
            {
                Proc.obj.errlog.WriteErrorLog(ex.Message);
            }
            return data;
        }

        private void Write<T>(T data, string file) where T : StrageModel
        {
            data.BeforeSave();
            // File.Create truncates any earlier file of that name before the new content is
            // written.
            using (FileStream fs = File.Create(Path.Combine(Utility.obj.CurDir, file)))
            {
                Serializer.Serialize(fs, data);
            }
            data.AfterSave();
        }

        // シングルトン
        public static Static obj = new Static();
    }

    /// <summary>
    /// setting.dat の中身。ProtoMember の番号は保存形式なので変えないこと。
    /// </summary>
    [ProtoContract]
    public class SettingData : StrageModel
    {
        [ProtoMember(1)]
        public List<UrlItem> urls = new List<UrlItem>();
        [ProtoMember(2)]
        public List<Net.SendPing> pings = new List<Net.SendPing>();
        [ProtoMember(3)]
        public AppSetting appsetting = new AppSetting();

        public void AfterLoad()
        {
        }
        public void BeforeLoad()
        {
        }
        public void AfterSave()
        {
        }
        public void BeforeSave()
        {
        }
        /// <summary>
        /// Only appsetting gets first-run values here; urls and pings start as empty lists.
        /// </summary>
        public void Init()
        {
            this.appsetting.Init();
        }
    }
}
