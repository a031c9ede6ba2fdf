/// <summary>
/// Internal command callback with no arguments and no return value.
/// </summary>
internal delegate void CommandHandler();
