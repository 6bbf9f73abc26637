namespace CloseConsole.My
{
    /// <summary>
    /// Gives access to this assembly's application services object, as My.Application does in Visual Basic.
    /// </summary>
    internal static class MyProject
    {
        private static readonly MyApplication m_Application = new MyApplication();

        internal static MyApplication Application
        {
            get { return m_Application; }
        }
    }
}
