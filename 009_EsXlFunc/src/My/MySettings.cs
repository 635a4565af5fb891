namespace EsXlFunc.My
{
    // The add-in's settings class, which My.Settings hands out; it holds no settings.
    internal sealed class MySettings : System.Configuration.ApplicationSettingsBase
    {
        private static readonly MySettings defaultInstance = (MySettings)Synchronized(new MySettings());

        public static MySettings Default
        {
            get
            {
                return defaultInstance;
            }
        }
    }
}
