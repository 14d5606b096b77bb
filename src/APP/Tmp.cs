/*
 * Holds debug data in memory only; Start and End do nothing, so none of it is ever written to
 * disk.
 */
using Pinger.Items.Debug;

namespace Pinger.APP
{
    /// <summary>
    /// 保存しない一時データ
    /// </summary>
    public class Tmp : StaticInterface
    {
        public DebugDatas debugdatas = new DebugDatas();

        public void Start()
        {
        }
        public void End()
        {
        }

        // シングルトン
        public static Tmp obj = new Tmp();
    }
}
