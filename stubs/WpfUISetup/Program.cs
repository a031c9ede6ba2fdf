namespace WpfUISetup { internal static class Program { [System.STAThread] private static int Main() { return 0; } } }
