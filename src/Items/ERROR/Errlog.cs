using System;
using System.Diagnostics;
using Pinger.APP;

namespace Pinger.Items.ERROR
{
    public class Errlog
    {
        // エラー書き込み関数
        public void WriteErrorLog(string log)
        {
            try
            {
                // Frame 1 is the caller of WriteErrorLog, so the log names the method that
                // reported the error rather than this one.
                StackFrame sf = new StackFrame(1);
                string funcName = sf.GetMethod().Name;
                string className = sf.GetMethod().ReflectedType.FullName;
                MainWindow.CurretWindow.LogWrite("DEBUG ERR [" + className + " . " + funcName + "] " + log);
            }
            catch (Exception e)
            {
                // デバッグ情報
                // The main window's log cannot be written, so calling this method again would fail
                // the same way; the error goes to the debug output instead.
                System.Diagnostics.Debug.WriteLine(log + " : " + e.Message);
            }
        }
    }
}
