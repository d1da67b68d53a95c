namespace RenmeBex
{
    /// <summary>
    /// 全局变量，由 FormMain.LoadSystem 设置
    /// </summary>
    public static class Local
    {
        public static string AppPath = "";//程序路径
        public static string PuHuoLogFile = "";//铺货日志文件
    }
}
