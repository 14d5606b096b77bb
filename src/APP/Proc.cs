/*
 * Holds the process-wide error log and settings watcher as one shared instance. Start and End only
 * start and stop the watcher, and the error log needs neither call.
 */
using Pinger.Items.ERROR;
using Pinger.Process.Setting;

namespace Pinger.APP
{
    /// <summary>
    /// エラーログと設定の監視
    /// </summary>
    public class Proc : StaticInterface
    {
        public Errlog errlog = new Errlog();
        public SettingWatch Settingwacher = new SettingWatch();

        public void Start()
        {
            Settingwacher.Start();
        }
        public void End()
        {
            Settingwacher.End();
        }

        // シングルトン
        public static Proc obj = new Proc();
    }
}
