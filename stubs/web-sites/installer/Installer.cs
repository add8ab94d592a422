// Stand-in for the SDK installers the program downloads and starts (downloads.example/sdks/*.exe:
// oalinst.exe, jdk-7u55-windows-i586.exe, android-windows.exe). server.py serves this one program
// under each of those names; it installs nothing and ends at once.
static class Installer
{
    static int Main() { return 0; }
}
