/*
 * Singleton that owns the shared timer, the ping result parser, the small formatting helper and
 * the URL thread, so other classes reach them through `Utility.obj`. `Start` and `End` start and
 * stop the timer and URL thread together.
 */
using System.Windows.Threading;
using System.Reflection;
using System.IO;
using Pinger.Items.Xml;
using Pinger.Items.UTILITY;
using Pinger.Items.URL;

namespace Pinger.APP
{
	public class Utility : StaticInterface
	{
        public Items.Util.Timer timer = new Items.Util.Timer();
        public PingResultParse xmlparser = new PingResultParse();
        public utility  util = new utility();
        public UrlThread urlthd = new UrlThread();

        /// <summary>
        /// Folder that holds the running assembly, read from its location each time the property is
        /// used.
        /// </summary>
        public string CurDir
        {
            get
            {
                return System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            }
        }

        public void Start()
        {
            timer.Start();
            urlthd.Start();
        }
        /// <summary>
        /// Stops the same two workers in the same order that `Start` started them.
        /// </summary>
        public void End()
        {
            timer.Stop();
            urlthd.Stop();
        }


        // シングルトン
        public static Utility obj = new Utility();
	}
}
