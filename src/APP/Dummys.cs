/*
 * Declares two interfaces: one pairs a load and unload call, the other adds hooks before and after
 * loading and saving plus an initializer.
 */
namespace Pinger.APP
{
    interface StaticInterface
    {
        /// <summary>
        /// load
        /// </summary>
        void Start();
        /// <summary>
        /// unload
        /// </summary>
        void End();
    }
    interface StrageModel
    {
        void AfterLoad();
        void BeforeLoad();
        void AfterSave();
        void BeforeSave();
        void Init();
    }
}
